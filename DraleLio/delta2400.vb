Option Explicit On
Imports Microsoft.Office.Interop.Access

Class delta2400
    Public Function NumOperations() As Short
        Return 3
    End Function

    Public Function PertainsToVersion() As String
        Return "2.4.0.0"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function

    Public Function PertainsToMinorVersion() As Integer
        Return 4
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        Return 0
    End Function

    Public Function PertainsToBuildID() As Integer
        Return 0
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Dao.Database, ByRef dbTgt As Dao.Database, ByRef frController As frMain)
        On Error GoTo ErrorHandler

        Dim rsMetaDatabase As Dao.Recordset
        Dim rsKeysetMapsInc As Dao.Recordset
        Dim rsKeymapKeysInc As Dao.Recordset
        Dim rsKeysetKeys As Dao.Recordset
        Dim rsDefKeysInc As Dao.Recordset
        Dim nLastKeysetMap As Short
        Dim nNewKeysetMap As Short
        Dim nLastKeymapKey As Short
        Dim nNewKeymapKey As Short
        Dim nLastDefKey As Short
        Dim nNewDefKey As Short
        Dim nMaxKeymapKeys As Short
        Dim nNewMaxKeymapKeys As Short
        Dim nMaxDefaultSetMapKeys As Short
        Dim nMaxDefaultProgKeys As Short
        Dim nMaxKeymapKeyOrder As Short
        Dim nMaxDefaultProgKeyOrder As Short
        Dim nDefaultProgKeyID As Short
        Dim nCounter As Short
        Dim nNewKeysetMapIDs() As Short
        Dim nPhantomDevices() As Integer
        Dim bKS1KeysToDo As Boolean
        Dim nKeysetCount As Short
        Dim nPhantomCount As Short
        Dim nTotalDevices As Short
        Dim nDeviceID As Integer
        Dim rsKeysets As Dao.Recordset
        Dim rsPhantoms As Dao.Recordset
        Dim nCurrID As Short
        Dim rsLabelSrc As Dao.Recordset
        Dim rsLabelDes As Dao.Recordset
        Dim strSQL As String
        Dim nDescriptionID As Integer
        Dim strSelect As String
        Dim rsDefaultDataKeys As Dao.Recordset
        Dim rsProgDataKeys As Dao.Recordset
        Dim nCurrOrder As Short
        Dim nFieldValue As Short
        Dim nTypeID As Short
        Dim currDeviceID As Integer

        ' The first three values are written to MetaDatabase. The last two are thresholds used
        ' later: map 1 key map keys with order above 100, and default programmable keys with id
        ' above 35, are copied to the other maps.
        nMaxKeymapKeys = 26
        nMaxDefaultSetMapKeys = 112
        nMaxDefaultProgKeys = 45
        nMaxKeymapKeyOrder = 100
        nMaxDefaultProgKeyOrder = 35

        rsMetaDatabase = dbTgt.OpenRecordset("MetaDatabase")
        rsMetaDatabase.MoveFirst()

        ' Only the first MetaDatabase row is edited.
        If Not rsMetaDatabase.EOF Then
            rsMetaDatabase.Edit()
            rsMetaDatabase.Fields("keyset_key_maps").Value = nMaxKeymapKeys
            rsMetaDatabase.Fields("keyset_keys").Value = nMaxDefaultSetMapKeys
            rsMetaDatabase.Fields("station_programmable_keys").Value = nMaxDefaultProgKeys
            rsMetaDatabase.Update()
        End If

        rsMetaDatabase.Close()
        rsMetaDatabase = Nothing

        ' We need to renumber the keysets from n-9 in the keyset maps, key maps, and keysets tables
        rsKeysetMapsInc = dbTgt.OpenRecordset("SELECT * FROM KeysetKeyMaps ORDER BY keyset_key_map_id ASC")
        ' The walk goes backwards, highest id first, so each id is raised into a value already
        ' vacated. For ids 1, 2, 3, the 3 becomes 4 before the 2 becomes 3. MoveLast also makes
        ' RecordCount below give the full row count.
        rsKeysetMapsInc.MoveLast(0)

        nNewMaxKeymapKeys = rsKeysetMapsInc.RecordCount()

        ' Make arrays to capture the computed keyset map ids
        ReDim nNewKeysetMapIDs(nNewMaxKeymapKeys)

        nCounter = 0
        Do Until rsKeysetMapsInc.BOF
            ' Get the last keyset map id
            rsKeysetMapsInc.Edit()
            nLastKeysetMap = rsKeysetMapsInc.Fields("keyset_key_map_id").Value
            nNewKeysetMap = nLastKeysetMap + 1
            rsKeysetMapsInc.Fields("keyset_key_map_id").Value = nNewKeysetMap
            nNewKeysetMapIDs(nCounter) = nNewKeysetMap
            nCounter = nCounter + 1
            rsKeysetMapsInc.Update()
            rsKeysetMapsInc.MovePrevious()
        Loop
        rsKeysetMapsInc.Close()
        rsKeysetMapsInc = Nothing

        ' KeysetKeyMapKeys table
        rsKeymapKeysInc = dbTgt.OpenRecordset("SELECT * FROM KeysetKeyMapKeys ORDER BY keyset_key_map_id ASC")
        rsKeymapKeysInc.MoveLast(0)

        Do Until rsKeymapKeysInc.BOF
            rsKeymapKeysInc.Edit()
            nLastKeymapKey = rsKeymapKeysInc.Fields("keyset_key_map_id").Value
            nNewKeymapKey = nLastKeymapKey + 1
            rsKeymapKeysInc.Fields("keyset_key_map_id").Value = nNewKeymapKey
            rsKeymapKeysInc.Update()
            rsKeymapKeysInc.MovePrevious()
        Loop
        rsKeymapKeysInc.Close()

        ' KeysetDefaultProgrammableKeys table
        rsDefKeysInc = dbTgt.OpenRecordset("SELECT * FROM KeysetDefaultProgrammableKeys ORDER BY keyset_key_map_id ASC")
        rsDefKeysInc.MoveLast(0)

        Do Until rsDefKeysInc.BOF
            rsDefKeysInc.Edit()
            nLastDefKey = rsDefKeysInc.Fields("keyset_key_map_id").Value
            nNewDefKey = nLastDefKey + 1
            rsDefKeysInc.Fields("keyset_key_map_id").Value = nNewDefKey
            rsDefKeysInc.Update()
            rsDefKeysInc.MovePrevious()
        Loop
        rsDefKeysInc.Close()

        ' Need to renumber the keysets and phantoms (keys 10 - 15)
        rsKeysets = dbTgt.OpenRecordset("Keysets")
        nKeysetCount = rsKeysets.RecordCount()

        rsPhantoms = dbTgt.OpenRecordset("QueryPhantoms")
        ' MoveLast then MoveFirst fills in RecordCount for the query and rewinds it for the loop
        ' below. This is skipped on an empty result, whose count is 0.
        If Not rsPhantoms.EOF Then
            rsPhantoms.MoveLast()
            rsPhantoms.MoveFirst()
        End If
        nPhantomCount = rsPhantoms.RecordCount

        ' Our new count is the sum of the phatoms and keysets
        nTotalDevices = nKeysetCount + nPhantomCount

        ' Keyset device ids fill the front of the array and phantom ids follow. For example, 3
        ' keysets and 2 phantoms fill entries 0 to 4.
        ReDim nPhantomDevices(nTotalDevices)

        nCounter = 0

        ' Storing the device ID temporarily too for later use
        Do Until rsKeysets.EOF
            rsKeysets.Edit()
            nDeviceID = rsKeysets.Fields("device_id").Value
            nPhantomDevices(nCounter) = nDeviceID

            nCounter = nCounter + 1

            ' Both map references move up by one to follow the renumbered KeysetKeyMaps ids.
            nCurrID = rsKeysets.Fields("keyset_key_map_id").Value
            rsKeysets.Fields("keyset_key_map_id").Value = nCurrID + 1

            nCurrID = rsKeysets.Fields("alternate_keyset_key_map_id").Value
            rsKeysets.Fields("alternate_keyset_key_map_id").Value = nCurrID + 1
            rsKeysets.Update()

            rsKeysets.MoveNext()
        Loop
        rsKeysets.Close()
        rsKeysets = Nothing

        Do Until rsPhantoms.EOF
            nDeviceID = rsPhantoms.Fields("device_id").Value
            nPhantomDevices(nCounter) = nDeviceID

            nCounter = nCounter + 1
            rsPhantoms.MoveNext()
        Loop
        rsPhantoms.Close()
        rsPhantoms = Nothing

        frController.IncrementProgress()

        ' Transfer KeysetKeyMapKeys table, KeysetKeyMaps table, and KeysetDefaultProgrammableKeys 
        ' This table contains both shifted and unshifted data. Because the KeysetKeyMapKeys table
        ' holds both, we will need to copy both sets of data over.
        TransferTableData(m_dbDefault, "KeysetKeyMapKeys", m_dbTarget, "KeysetKeyMapKeys", "keyset_key_map_id", True, 0, True, False)

        TransferTableData(m_dbDefault, "KeysetKeyMaps", m_dbTarget, "KeysetKeyMaps", "keyset_key_map_id", True, 0, True, False)

        TransferTableData(m_dbDefault, "KeysetDefaultProgrammableKeys", m_dbTarget, "KeysetDefaultProgrammableKeys", "keyset_key_map_id", True, 0, True, False)

        ' Map the feature code devices of keyset map 1 from the default database to the target database,
        ' first in the key map keys and then in the default programmable keys.
        bKS1KeysToDo = True
        ' One loop serves two tables. When the map 1 key map keys run out, the recordset is
        ' swapped for the map 1 default programmable keys and the loop carries on. bKS1KeysToDo
        ' makes that swap happen only once.
        rsKeysetKeys = dbTgt.OpenRecordset("SELECT * FROM KeysetKeyMapKeys WHERE keyset_key_map_id = 1")
        Do Until rsKeysetKeys.EOF
            rsKeysetKeys.Edit()
            currDeviceID = rsKeysetKeys.Fields("field_device_id").Value

            ' A field_device_id of 1 is kept. Any other value is looked up by description_id in
            ' the default database and replaced by the target device with the same description_id.
            ' If either lookup returns nothing, the value stays.
            If currDeviceID <> 1 Then
                strSelect = "SELECT FeatureCodesStaticInformation.description_id FROM FeatureCodesStaticInformation INNER JOIN FeatureCodes ON FeatureCodesStaticInformation.feature_code_logical_number_id = FeatureCodes.logical_number_id WHERE FeatureCodes.device_id = " & currDeviceID
                rsLabelSrc = m_dbDefault.OpenRecordset(strSelect)
                If Not rsLabelSrc.EOF Then
                    nDescriptionID = rsLabelSrc.Fields("description_id").Value()
                    strSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes INNER JOIN FeatureCodesStaticInformation ON FeatureCodes.logical_number_id = FeatureCodesStaticInformation.feature_code_logical_number_id WHERE FeatureCodesStaticInformation.description_id = " & nDescriptionID
                    rsLabelDes = dbTgt.OpenRecordset(strSQL)
                    If Not rsLabelDes.EOF Then
                        rsKeysetKeys.Fields("field_device_id").Value = rsLabelDes.Fields("device_id").Value
                    End If
                    rsLabelDes.Close()
                End If
                rsLabelSrc.Close()
            End If
            rsKeysetKeys.Update()
            rsKeysetKeys.MoveNext()
            ' If the first query returns no rows, the loop body never runs, so the swap never
            ' happens and the map 1 default programmable keys are not remapped.
            If rsKeysetKeys.EOF And bKS1KeysToDo = True Then
                bKS1KeysToDo = False
                rsKeysetKeys.Close()
                rsKeysetKeys = dbTgt.OpenRecordset("SELECT * FROM KeysetDefaultProgrammableKeys WHERE keyset_key_map_id = 1")
            End If
        Loop
        rsKeysetKeys.Close()

        ' Migrate the keyset data keys
        ' Each keyset map may have different keys, labels, and values.
        ' Grab the list of keysets, and go through the table with the bigger numbers.
        ' You should have the index from that search to know which entries you will need to duplicate.
        ' Make the duplicate entries with the same index as you found from the last set of entries.

        frController.IncrementProgress()

        rsKeysetKeys = dbTgt.OpenRecordset("KeysetKeyMapKeys")
        Do Until rsKeysetKeys.EOF
            rsKeysetKeys.Edit()
            nCurrID = rsKeysetKeys.Fields("keyset_key_map_id").Value
            nCurrOrder = rsKeysetKeys.Fields("order").Value
            nFieldValue = rsKeysetKeys.Fields("field_value").Value
            nTypeID = rsKeysetKeys.Fields("type_id").Value
            nDeviceID = rsKeysetKeys.Fields("field_device_id").Value

            ' Only map 1 rows with order above 100 are duplicated, once per shifted id. With 3
            ' maps and a map 1 row of order 105, three rows of order 105 are added, for maps 4, 3
            ' and 2.
            If nCurrID = 1 And nCurrOrder > nMaxKeymapKeyOrder Then
                nCounter = 0
                Do Until nCounter >= nNewMaxKeymapKeys
                    With rsKeysetKeys
                        .AddNew()
                        .Fields("keyset_key_map_id").Value = nNewKeysetMapIDs(nCounter)
                        .Fields("Order").Value = nCurrOrder
                        .Fields("type_id").Value = nTypeID
                        .Fields("field_value").Value = nFieldValue
                        .Fields("field_device_id").Value = nDeviceID
                        nCounter = nCounter + 1
                        .Update()
                    End With
                Loop
            End If
            rsKeysetKeys.MoveNext()
        Loop

        ' Piggy-back off that same for loop to migrate out our KeysetDefaultProgrammableKeys values
        rsKeysetKeys.Close()
        rsKeysetKeys = Nothing
        rsDefaultDataKeys = dbTgt.OpenRecordset("KeysetDefaultProgrammableKeys")
        rsProgDataKeys = dbTgt.OpenRecordset("StationProgrammableKeys")

        Do Until rsDefaultDataKeys.EOF
            ' Get all the values of the fields above.
            rsDefaultDataKeys.Edit()
            nCurrID = rsDefaultDataKeys.Fields("keyset_key_map_id").Value
            nDefaultProgKeyID = rsDefaultDataKeys.Fields("keyset_default_programmable_key_id").Value
            nFieldValue = rsDefaultDataKeys.Fields("field_value").Value
            nTypeID = rsDefaultDataKeys.Fields("type_id").Value
            nDeviceID = rsDefaultDataKeys.Fields("field_device_id").Value

            ' The same copying applies to default programmable keys above 35. Each such key is
            ' also written to StationProgrammableKeys once per recorded device: 3 keysets and 2
            ' phantoms give five station rows per key.
            If nCurrID = 1 And nDefaultProgKeyID > nMaxDefaultProgKeyOrder Then
                nCounter = 0
                Do Until nCounter >= nNewMaxKeymapKeys
                    With rsDefaultDataKeys
                        ' Create a row in the Keyset Default Programmable Keys table and in the 
                        ' Station Programmable Keys table, using the appropriate keyset map ID
                        ' and other fields
                        .AddNew()
                        .Fields("keyset_key_map_id").Value = nNewKeysetMapIDs(nCounter)
                        .Fields("keyset_default_programmable_key_id").Value = nDefaultProgKeyID
                        .Fields("type_id").Value = nTypeID
                        .Fields("field_value").Value = nFieldValue
                        .Fields("field_device_id").Value = nDeviceID
                        nCounter = nCounter + 1
                        .Update()
                    End With
                Loop
                nCounter = 0

                ' nTotalDevices matches the number of filled entries in nPhantomDevices, so every
                ' keyset and phantom device gets a row.
                Do Until nCounter >= nTotalDevices
                    With rsProgDataKeys
                        .AddNew()
                        .Fields("device_id").Value = nPhantomDevices(nCounter)
                        .Fields("station_programmable_key_id").Value = nDefaultProgKeyID
                        .Fields("type_id").Value = nTypeID
                        .Fields("field_value").Value = nFieldValue
                        .Fields("field_device_id").Value = nDeviceID
                        nCounter = nCounter + 1
                        .Update()
                    End With
                Loop
            End If
            rsDefaultDataKeys.MoveNext()
        Loop

        rsDefaultDataKeys.Close()
        rsDefaultDataKeys = Nothing

        rsProgDataKeys.Close()
        rsProgDataKeys = Nothing

        frController.IncrementProgress()

HandleWay:
        Exit Sub

ErrorHandler:
        ' A True result from HandleException retries the statement that failed. Otherwise the sub
        ' exits through HandleWay, with no further progress steps.
        If HandleException("delta2400") Then Resume
        Resume HandleWay
    End Sub
End Class
