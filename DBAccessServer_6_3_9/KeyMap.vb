' Adds and deletes key maps of three kinds, chosen by folder type 95, 96 or 665, each with its own
' map table and key table. DoTask routes task 19 to the add routine and task 20 to the delete
' routine, and turns any error into a returned error number. Adding reads a per-kind key count
' from the meta-database, creates each requested map and then fills its keys. For type 96 it fills
' keys through two stored append queries, and for the other types it inserts one row per key
' position. Deleting clears the matching tables and then runs Cleanup with a mode number specific
' to the kind.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<ProgId("KeyMap_NET.KeyMap")> Public Class KeyMap

    ''' <summary>
    ''' Returns 0 on success; otherwise it returns the error number, including the one raised for a
    ''' task id other than 19 or 20.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer

        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case 19
                Add_KeyMaps(dbCurrent, lFolderType, arrTaskData)
            Case 20
                Delete_KeyMaps(dbCurrent, lFolderType, arrTaskData)
            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
        End Select

        DoTask = 0
NormalReturn:
        Exit Function

ErrorHandler:
        ErrorMessageBox()
        DoTask = Err.Number
        Resume NormalReturn
    End Function

    Private Sub Add_KeyMaps(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)

        Dim i As Short
        Dim keyLabelsMaxSize As Short
        Dim KeysIndex As Short
        Dim keysECCount As Short
        Dim lSetNumber As Short
        Dim addKeySets As AddGenericTable
        Dim AddDevices As AddGenericTable
        Dim AddKeySetKeyMapKeys As AddGenericTable
        Dim qdCopysetKeyMapkeyLabels As Microsoft.Office.Interop.Access.Dao.QueryDef
        Dim qdCopysetDefault As Microsoft.Office.Interop.Access.Dao.QueryDef
        Dim sKeyMap As String = ""
        Dim sKeyMapKey As String = ""
        Dim rsMetaDatabase As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim keySetKeysMax As Short

        addKeySets = New AddGenericTable
        AddKeySetKeyMapKeys = New AddGenericTable
        AddDevices = New AddGenericTable

        ' Element 0 of arrTaskData is itself an array of key map set numbers, and its bounds drive
        ' the outer loop.
        KeysIndex = LBound((arrTaskData(0)), 1)
        keysECCount = UBound((arrTaskData(0)), 1)

        rsMetaDatabase = dbDatabase.OpenRecordset("QueryMetaDatabase", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)

        If lFolderType = 95 Then
            sKeyMap = "DSSKeyMaps"
            sKeyMapKey = "DSSKeyMapKeys"
            ' The key count is read before the recordset is closed below. For a folder type other
            ' than these three it stays 0, so no key rows are added.
            keySetKeysMax = rsMetaDatabase.Fields("dss_keys").Value
        ElseIf lFolderType = 96 Then
            sKeyMap = "KeysetKeyMaps"
            sKeyMapKey = "KeysetKeyMapKeys"
            keySetKeysMax = rsMetaDatabase.Fields("keyset_keys").Value
        ElseIf lFolderType = 665 Then
            sKeyMap = "DSSKeyMapsACP"
            sKeyMapKey = "DSSKeyMapKeysACP"
            keySetKeysMax = rsMetaDatabase.Fields("dss_acp_keys").Value
        End If

        rsMetaDatabase.Close()

        ' Both query definitions are fetched once and reused for each set, with only their
        ' parameter reset per iteration.
        qdCopysetKeyMapkeyLabels = dbDatabase.QueryDefs("AppendKeysetKeyMapKeys")
        qdCopysetDefault = dbDatabase.QueryDefs("AppendKeysetDefaultProgrammableKeys2")

        For i = KeysIndex To keysECCount
            lSetNumber = arrTaskData(0)(i)
            ' The map row is added before its keys, for every folder type.
            addKeySets.Add(dbDatabase, sKeyMap, lSetNumber)
            If lFolderType = 96 Then
                qdCopysetKeyMapkeyLabels.Parameters("keyset_key_map_id").Value = lSetNumber
                ' For type 96 the key labels and the default programmable keys come from these two
                ' append queries, not from the per-position loop.
                qdCopysetKeyMapkeyLabels.Execute()
                qdCopysetDefault.Parameters("keyset_key_map_id").Value = lSetNumber
                qdCopysetDefault.Execute()
            Else
                ' One key row is added per position, so with a count of 3 and sets {7, 9} the rows
                ' are (7,1), (7,2), (7,3), (9,1), (9,2), (9,3).
                For keyLabelsMaxSize = 1 To keySetKeysMax
                    AddKeySetKeyMapKeys.Add(dbDatabase, sKeyMapKey, lSetNumber, keyLabelsMaxSize)
                Next keyLabelsMaxSize
            End If
        Next i

        addKeySets = Nothing
        AddKeySetKeyMapKeys = Nothing
        AddDevices = Nothing
        qdCopysetKeyMapkeyLabels = Nothing
        qdCopysetDefault = Nothing

    End Sub

    ''' <summary>
    ''' Unlike adding, this routine passes the whole arrTaskData to deletion and cleanup rather than
    ''' element 0. A folder type other than 95, 96 or 665 deletes nothing.
    ''' </summary>
    Private Sub Delete_KeyMaps(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)

        Dim sTable As String
        Dim nDBMode As Short

        If lFolderType = 95 Then
            sTable = "DSSKeyMaps"
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            sTable = "DSSKeyMapKeys"
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            nDBMode = 3
            Cleanup.CleanDatabase(dbDatabase, arrTaskData, nDBMode)
        ElseIf lFolderType = 96 Then
            sTable = "KeysetKeyMaps"
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            sTable = "KeysetKeyMapKeys"
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            sTable = "KeysetDefaultProgrammableKeys"
            ' Type 96 also clears KeysetDefaultProgrammableKeys, the table that Add_KeyMaps fills
            ' through its second append query.
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            nDBMode = 4
            Cleanup.CleanDatabase(dbDatabase, arrTaskData, nDBMode)
        ElseIf lFolderType = 665 Then
            sTable = "DSSKeyMapsACP"
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            sTable = "DSSKeyMapKeysACP"
            AddDeleteGeneric.Del_GenericTable(dbDatabase, sTable, arrTaskData)
            ' Each kind passes its own cleanup mode to Cleanup: 3 for type 95, 4 for type 96 and
            ' 17 for type 665.
            nDBMode = 17
            Cleanup.CleanDatabase(dbDatabase, arrTaskData, nDBMode)
        End If

    End Sub

End Class
