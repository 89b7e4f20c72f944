Class delta3229

    ''' <summary>
    ''' Matches the four IncrementProgress calls made in ApplyTo.
    ''' </summary>
    Public Function NumOperations() As Short
        Return 4
    End Function
    Public Function PertainsToVersion() As String

        Return "3.2.2.9"

    End Function
    Public Function PertainsToMajorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToMinorVersion() As Integer

        Return 2

    End Function
    Public Function PertainsToDatabaseVersion() As Integer

        Return 2

    End Function
    Public Function PertainsToBuildID() As Integer

        Return 9

    End Function

    ''' <summary>
    ''' Every change is written to dbTgt or m_dbTarget; dbSrc is never read, and the controller form
    ''' supplies feature code insertion and progress reporting.
    ''' </summary>
    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)
        ' Any runtime error from here on jumps to HandleException, so a failure skips every later
        ' step unless the handler asks for a retry.
        On Error GoTo HandleException
        Dim frCaller As frMain
        frCaller = frController

        'Add the new feature codes
        frCaller.AddFeatureCode("363", 144, False, True, False)
        ' The second argument is the logical number id; these four calls use the consecutive ids
        ' 144 to 147.
        frCaller.AddFeatureCode("362", 145, False, True, False)
        frCaller.AddFeatureCode("364", 146, False, True, False)
        frCaller.AddFeatureCode("388", 147, False, True, False)

        'Increment the Progress
        frController.IncrementProgress()

        ' Equals the highest Order value written for each key map further down.
        Dim nNewKeysetKeys As Short = 118 'account for new midnight key

        Dim rsBoards As Microsoft.Office.Interop.Access.Dao.Recordset
        ' Only the first MetaDatabase row is updated; any further rows keep their keyset_keys
        ' value.
        rsBoards = dbTgt.OpenRecordset("MetaDatabase")
        rsBoards.MoveFirst()
        If Not rsBoards.EOF = True Then
            rsBoards.Edit()
            rsBoards.Fields("keyset_keys").Value = nNewKeysetKeys
            rsBoards.Update()
        End If
        rsBoards.Close()
        rsBoards = Nothing

        'Fix for the Casual Call
        Dim sSQL As String
        Dim nNetBufferFeatureID As Short       '36
        ' Stays 0 when FeatureCodes has no row for the feature, and that 0 is then written as the
        ' field_device_id of the matching key.
        Dim nFeatureNetBufferFieldDeviceID As Short = 0

        Dim nIntBufferFeatureID As Short       '71
        Dim nFeatureIntBufferFieldDeviceID As Short = 0

        Dim nEMBufferFeatureID As Short        '47
        Dim nMFEMBufferDeviceID As Short = 0

        Dim nSpeakerBufferFeatureID As Short   '62
        Dim nMFSpeakerBufferDeviceID As Short = 0

        Dim rsKeysetKeyMaps As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsKeysetKeyMapKeys As Microsoft.Office.Interop.Access.Dao.Recordset

        ' These are the logical number ids whose device ids feed the keys with Order 114, 116, 117
        ' and 118.
        nNetBufferFeatureID = 36
        nIntBufferFeatureID = 71
        nEMBufferFeatureID = 47
        nSpeakerBufferFeatureID = 62

        Dim rsMFBoard As Microsoft.Office.Interop.Access.Dao.Recordset

        'Network Buffer (net1)
        sSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & nNetBufferFeatureID
        ' Only the first matching row is read, so if several FeatureCodes rows share the id, the
        ' rest are ignored.
        rsMFBoard = dbTgt.OpenRecordset(sSQL)

        If rsMFBoard.EOF = False Then
            ' CShort raises an overflow error for a device id above 32767, and that error goes to
            ' HandleException.
            nFeatureNetBufferFieldDeviceID = CShort(rsMFBoard.Fields("device_id").Value)
        End If
        rsMFBoard.Close()
        rsMFBoard = Nothing

        'Internal Buffer (int)
        sSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & nIntBufferFeatureID
        rsMFBoard = dbTgt.OpenRecordset(sSQL)

        If rsMFBoard.EOF = False Then
            nFeatureIntBufferFieldDeviceID = CShort(rsMFBoard.Fields("device_id").Value)
        End If
        rsMFBoard.Close()
        rsMFBoard = Nothing

        'E&M Buffer
        sSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & nEMBufferFeatureID
        rsMFBoard = dbTgt.OpenRecordset(sSQL)
        If rsMFBoard.EOF = False Then
            nMFEMBufferDeviceID = CShort(rsMFBoard.Fields("device_id").Value)
        End If
        rsMFBoard.Close()
        rsMFBoard = Nothing

        'Speaker Buffer
        sSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & nSpeakerBufferFeatureID
        rsMFBoard = dbTgt.OpenRecordset(sSQL)
        If rsMFBoard.EOF = False Then
            nMFSpeakerBufferDeviceID = CShort(rsMFBoard.Fields("device_id").Value)
        End If
        rsMFBoard.Close()
        rsMFBoard = Nothing

        ' The ascending order sets the order of the backward walk below, which fills the id array
        ' from the highest id down to the lowest.
        rsKeysetKeyMaps = dbTgt.OpenRecordset("SELECT * FROM KeysetKeyMaps ORDER BY keyset_key_map_id ASC")

        ' MoveLast makes RecordCount include every row, not only the rows visited so far; on an
        ' empty table the count stays 0 and neither loop runs.
        If rsKeysetKeyMaps.EOF = False Then rsKeysetKeyMaps.MoveLast()
        Dim nEndOfRecordSet As Short = CShort(rsKeysetKeyMaps.RecordCount)
        Dim nCount As Short
        Dim nRecordKeysetKeyMapID As Short
        Dim rgnKeysetKeyMapIDs() As Short

        ' The upper bound equals the row count, so the array has one more slot than there are
        ' rows; only indexes below the count are read later.
        ReDim rgnKeysetKeyMapIDs(nEndOfRecordSet)
        nCount = 0
        ' Walks from the last row back to the first, so index 0 holds the largest
        ' keyset_key_map_id; the loop ends once MovePrevious passes the first row and BOF becomes
        ' True.
        While rsKeysetKeyMaps.BOF = False
            rsKeysetKeyMaps.Edit()
            nRecordKeysetKeyMapID = CShort(rsKeysetKeyMaps.Fields("keyset_key_map_id").Value)
            rgnKeysetKeyMapIDs(nCount) = nRecordKeysetKeyMapID
            nCount = nCount + 1
            rsKeysetKeyMaps.MovePrevious()
        End While
        rsKeysetKeyMaps.Close()
        rsKeysetKeyMaps = Nothing

        nCount = 0

        ' Opened once and used only for appending, while each existence check runs as its own
        ' filtered query.
        rsKeysetKeyMapKeys = dbTgt.OpenRecordset("KeysetKeyMapKeys")

        ' If KeysetKeyMapKeys is empty, no keys are appended at all, even when key maps exist.
        If rsKeysetKeyMapKeys.EOF = False Then
            rsKeysetKeyMapKeys.Edit()
            ' For each key map id, each Order from 113 to 118 is added only when that map has no
            ' row with that Order, so running the step again adds no duplicates.
            While nCount < nEndOfRecordSet
                Dim rsSelectKeysetKeyMapKeys As Microsoft.Office.Interop.Access.Dao.Recordset
                Dim sSelect As String

                sSelect = "SELECT * FROM [KeysetKeyMapKeys] WHERE ([keyset_key_map_id] = " & rgnKeysetKeyMapIDs(nCount) & " AND [Order] = 113)"
                rsSelectKeysetKeyMapKeys = dbTgt.OpenRecordset(sSelect)
                If rsSelectKeysetKeyMapKeys.EOF = True Then
                    ' Order 113 gets type_id 122 and the fixed device 1 rather than a looked-up
                    ' buffer device.
                    rsKeysetKeyMapKeys.AddNew()
                    rsKeysetKeyMapKeys.Fields("keyset_key_map_id").Value = rgnKeysetKeyMapIDs(nCount)
                    rsKeysetKeyMapKeys.Fields("Order").Value = 113
                    rsKeysetKeyMapKeys.Fields("type_id").Value = 122
                    rsKeysetKeyMapKeys.Fields("field_value").Value = 0
                    rsKeysetKeyMapKeys.Fields("field_device_id").Value = 1
                    rsKeysetKeyMapKeys.Update()
                End If
                rsSelectKeysetKeyMapKeys.Close()
                rsSelectKeysetKeyMapKeys = Nothing

                sSelect = "SELECT * FROM [KeysetKeyMapKeys] WHERE ([keyset_key_map_id] = " & rgnKeysetKeyMapIDs(nCount) & " AND [Order] = 114)"
                rsSelectKeysetKeyMapKeys = dbTgt.OpenRecordset(sSelect)
                If rsSelectKeysetKeyMapKeys.EOF = True Then
                    rsKeysetKeyMapKeys.AddNew()
                    rsKeysetKeyMapKeys.Fields("keyset_key_map_id").Value = rgnKeysetKeyMapIDs(nCount)
                    rsKeysetKeyMapKeys.Fields("Order").Value = 114
                    ' Orders 114, 116, 117 and 118 all use type_id 6 and differ only in which
                    ' buffer device id they store.
                    rsKeysetKeyMapKeys.Fields("type_id").Value = 6
                    rsKeysetKeyMapKeys.Fields("field_value").Value = 0
                    ' This is the device of feature 36, or 0 when that feature code was missing.
                    rsKeysetKeyMapKeys.Fields("field_device_id").Value = nFeatureNetBufferFieldDeviceID
                    rsKeysetKeyMapKeys.Update()
                End If
                rsSelectKeysetKeyMapKeys.Close()
                rsSelectKeysetKeyMapKeys = Nothing

                sSelect = "SELECT * FROM [KeysetKeyMapKeys] WHERE ([keyset_key_map_id] = " & rgnKeysetKeyMapIDs(nCount) & " AND [Order] = 115)"
                rsSelectKeysetKeyMapKeys = dbTgt.OpenRecordset(sSelect)
                If rsSelectKeysetKeyMapKeys.EOF = True Then
                    rsKeysetKeyMapKeys.AddNew()
                    rsKeysetKeyMapKeys.Fields("keyset_key_map_id").Value = rgnKeysetKeyMapIDs(nCount)
                    rsKeysetKeyMapKeys.Fields("Order").Value = 115
                    ' Order 115 uses type_id 102 and the fixed device 1, as Order 113 does.
                    rsKeysetKeyMapKeys.Fields("type_id").Value = 102
                    rsKeysetKeyMapKeys.Fields("field_value").Value = 0
                    rsKeysetKeyMapKeys.Fields("field_device_id").Value = 1
                    rsKeysetKeyMapKeys.Update()
                End If
                rsSelectKeysetKeyMapKeys.Close()
                rsSelectKeysetKeyMapKeys = Nothing

                sSelect = "SELECT * FROM [KeysetKeyMapKeys] WHERE ([keyset_key_map_id] = " & rgnKeysetKeyMapIDs(nCount) & " AND [Order] = 116)"
                rsSelectKeysetKeyMapKeys = dbTgt.OpenRecordset(sSelect)
                If rsSelectKeysetKeyMapKeys.EOF = True Then
                    rsKeysetKeyMapKeys.AddNew()
                    rsKeysetKeyMapKeys.Fields("keyset_key_map_id").Value = rgnKeysetKeyMapIDs(nCount)
                    rsKeysetKeyMapKeys.Fields("Order").Value = 116
                    rsKeysetKeyMapKeys.Fields("type_id").Value = 6
                    rsKeysetKeyMapKeys.Fields("field_value").Value = 0
                    rsKeysetKeyMapKeys.Fields("field_device_id").Value = nFeatureIntBufferFieldDeviceID
                    rsKeysetKeyMapKeys.Update()
                End If
                rsSelectKeysetKeyMapKeys.Close()
                rsSelectKeysetKeyMapKeys = Nothing

                sSelect = "SELECT * FROM [KeysetKeyMapKeys] WHERE ([keyset_key_map_id] = " & rgnKeysetKeyMapIDs(nCount) & " AND [Order] = 117)"
                rsSelectKeysetKeyMapKeys = dbTgt.OpenRecordset(sSelect)
                If rsSelectKeysetKeyMapKeys.EOF = True Then
                    rsKeysetKeyMapKeys.AddNew()
                    rsKeysetKeyMapKeys.Fields("keyset_key_map_id").Value = rgnKeysetKeyMapIDs(nCount)
                    rsKeysetKeyMapKeys.Fields("Order").Value = 117
                    rsKeysetKeyMapKeys.Fields("type_id").Value = 6
                    rsKeysetKeyMapKeys.Fields("field_value").Value = 0
                    rsKeysetKeyMapKeys.Fields("field_device_id").Value = nMFEMBufferDeviceID
                    rsKeysetKeyMapKeys.Update()
                End If
                rsSelectKeysetKeyMapKeys.Close()
                rsSelectKeysetKeyMapKeys = Nothing

                sSelect = "SELECT * FROM [KeysetKeyMapKeys] WHERE ([keyset_key_map_id] = " & rgnKeysetKeyMapIDs(nCount) & " AND [Order] = 118)"
                rsSelectKeysetKeyMapKeys = dbTgt.OpenRecordset(sSelect)
                If rsSelectKeysetKeyMapKeys.EOF = True Then
                    rsKeysetKeyMapKeys.AddNew()
                    rsKeysetKeyMapKeys.Fields("keyset_key_map_id").Value = rgnKeysetKeyMapIDs(nCount)
                    rsKeysetKeyMapKeys.Fields("Order").Value = 118
                    rsKeysetKeyMapKeys.Fields("type_id").Value = 6
                    rsKeysetKeyMapKeys.Fields("field_value").Value = 0
                    rsKeysetKeyMapKeys.Fields("field_device_id").Value = nMFSpeakerBufferDeviceID
                    rsKeysetKeyMapKeys.Update()
                End If
                rsSelectKeysetKeyMapKeys.Close()
                rsSelectKeysetKeyMapKeys = Nothing

                ' Advances to the next stored id; the bound came from RecordCount, so each
                ' collected id is handled once.
                nCount = nCount + 1
            End While

        End If
        rsKeysetKeyMapKeys.Close()
        rsKeysetKeyMapKeys = Nothing

        'Increment the Progress
        frController.IncrementProgress()

        'personal router device fix starts
        Dim sNextDeviceExt As String
        Dim rsDevice As Microsoft.Office.Interop.Access.Dao.Recordset
        ' This section queries and writes m_dbTarget rather than the dbTgt parameter.
        sSQL = "SELECT * FROM [Devices] WHERE [device_type] = 1226"
        rsDevice = m_dbTarget.OpenRecordset(sSQL)
        ' The insert below runs only when no device of type 1226 exists, so this step adds at most
        ' one such device.
        If rsDevice.EOF = True Then
            ' PP065 is used unless some device already has that extension, in which case
            ' GetNextPExtension supplies the value.
            sNextDeviceExt = "PP065"
            rsDevice.Close()
            rsDevice = Nothing
            ' Chr(34) wraps the extension in double quotes so the SQL compares it as a text
            ' literal.
            sSQL = "SELECT * FROM [Devices] WHERE [extension] = " & Chr(34) & "PP065" & Chr(34)
            rsDevice = m_dbTarget.OpenRecordset(sSQL)
            If rsDevice.EOF = False Then
                sNextDeviceExt = GetNextPExtension(m_dbTarget)
            End If
            rsDevice.Close()
            rsDevice = Nothing
            ' The table is reopened by name only to append the new row; fields not set here take
            ' their table defaults.
            rsDevice = m_dbTarget.OpenRecordset("Devices")
            rsDevice.AddNew()
            rsDevice.Fields("extension").Value = sNextDeviceExt
            rsDevice.Fields("device_type").Value = 1226
            rsDevice.Fields("node_id").Value = m_nLocalNodeID
            rsDevice.Fields("username").Value = "PERS ROUTE"
            rsDevice.Fields("description").Value = "Personal Router"
            rsDevice.Update()
            rsDevice.Close()
            rsDevice = Nothing
        End If
        'Increment the Progress
        frController.IncrementProgress()

        'Routing templates
        TransferTableData(m_dbDefault, "RoutingTemplates", m_dbTarget, "RoutingTemplates", "template_id", False, 0, False, False)
        ' The three tables are copied from m_dbDefault to m_dbTarget with template_id passed as
        ' the column name, templates first and then their steps and step destinations.
        TransferTableData(m_dbDefault, "RoutingTemplateSteps", m_dbTarget, "RoutingTemplateSteps", "template_id", False, 0, False, False)
        TransferTableData(m_dbDefault, "RoutingTemplateStepDests", m_dbTarget, "RoutingTemplateStepDests", "template_id", False, 0, False, False)

        'Increment the Progress
        frController.IncrementProgress()

ExitSub:
        Exit Sub

HandleException:
        ' HandleException gets the class name; a True result makes Resume run the failing
        ' statement again, otherwise control goes to ExitSub.
        If HandleException("delta3229") Then Resume
        Resume ExitSub

    End Sub
End Class
