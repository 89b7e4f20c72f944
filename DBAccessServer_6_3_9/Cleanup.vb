' Clears out or rewrites references to removed or replaced objects in an Access database through
' DAO. Each object type has a cleanup query whose rows name a table, a field and what to do with
' it. CleanDatabase and SwapReferences choose that query from the numeric object type. A grouping
' loop then passes each table's rows to a worker: Process seeks each given ID through a table
' index and deletes, resets or looks up a new value, while ProcessSwap replaces one ID with
' another using Find calls. Hunt group and forwarding path tables get extra passes that renumber
' their Order columns after a change.
Imports Microsoft.Office.Interop.Access

Friend Module Cleanup

    ''' <summary>
    ''' Names of saved cleanup queries, one per object type. The rows of each must supply
    ''' table_name, field_name and Action, and Process also reads Default, LookUp,
    ''' dependant_field_name and dependant_field_default.
    ''' </summary>
    Const strCleanUpBoards As String = "CleanUpBoards"
    Const strCleanUpDevices As String = "CleanUpDevices"
    Const strCleanUpSpeedDials As String = "CleanUpSpeedDials"
    Const strCleanUpAccountCodes As String = "CleanUpAccountCodes"
    Const strCleanUpKeymapsDSS As String = "CleanUpKeymapsDSS"
    Const strCleanUpKeymapsDSSACP As String = "CleanUpKeymapsDSSACP"
    Const strCleanUpKeymapsKeyset As String = "CleanUpKeymapsKeyset"
    Const strCleanUpIPCallConfigs As String = "CleanUpIPCallConfigurations"
    Const strCleanUpSIPGateways As String = "CleanUpSIPGateways"
    Const strCleanUpMoHProfiles As String = "CleanUpMusicOnHoldProfiles"
    Const strCleanUpFileBasedMoHs As String = "CleanUpFileBasedMoHs"
    Const strCleanUpSystemAccounts As String = "CleanUpSystemAccounts"
    Const strCleanUpPhoneApplications As String = "CleanUpPhoneApplications"
    Const strCleanUpPhoneApplicationProfiles As String = "CleanUpPhoneApplicationProfiles"
    Const strCleanUpDHCPIPAddressRanges As String = "CleanUpDHCPIPAddressRanges"
    Const strCleanUpDHCPServerStaticIPAddresses As String = "CleanUpDHCPServerStaticIPAddresses"
    Const strCleanUpDHCPServerElderixTags As String = "CleanUpDHCPServerElderixTags"

    ''' <summary>
    ''' Both arrIDs and intObjType are ByRef. Hunt group cleanup can write an element of arrIDs back
    ''' through a ByRef token in Process.
    ''' </summary>
    Public Sub CleanDatabase(ByRef dbDatabase As Dao.Database, ByRef arrIDs As Object, ByRef intObjType As Short)
        Dim rstCleanUp As Dao.Recordset = Nothing
        ' The case values are object type codes. For example, 1 opens the device cleanup query and
        ' 6 opens the board cleanup query; codes with no case raise error 1.
        Select Case intObjType
            Case 1
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpDevices, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 6
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpBoards, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 10
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpSpeedDials, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 7
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpAccountCodes, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 3
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpKeymapsDSS, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 4
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpKeymapsKeyset, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 17
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpKeymapsDSSACP, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 22
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpIPCallConfigs, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 23
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpSIPGateways, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 25
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpMoHProfiles, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 26
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpFileBasedMoHs, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 5
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpSystemAccounts, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 27
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpPhoneApplications, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 28
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpPhoneApplicationProfiles, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 29
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpDHCPIPAddressRanges, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 30
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpDHCPServerStaticIPAddresses, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 32
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpDHCPServerElderixTags, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case Else
                Err.Raise(1)
        End Select

        ' The dynaset type matters here: Filter, OpenRecordset and FindNext in
        ' ProcessCleanUpRecords all need a dynaset.
        ProcessCleanUpRecords(dbDatabase, rstCleanUp, arrIDs)

        rstCleanUp.Close()
    End Sub

    ''' <summary>
    ''' Handles the cleanup rows one table at a time. Each pass filters the cleanup recordset down
    ''' to a single table_name and gives that subset to Process, so a table is opened only once
    ''' however many fields of it are listed.
    ''' </summary>
    Private Sub ProcessCleanUpRecords(ByRef dbDatabase As Dao.Database, ByRef rstCleanUp As Dao.Recordset, ByRef arrIDs As Object)
        Do Until rstCleanUp.EOF
            Dim strTableName As String
            Dim rst As Dao.Recordset
            strTableName = CStr(rstCleanUp.Fields("table_name").Value)
            With rstCleanUp
                ' Quotes in the table name are doubled so the name stays inside the string literal
                ' of the criterion. In DAO a Filter only affects recordsets opened from this one
                ' afterwards, which is why OpenRecordset follows.
                .Filter = "table_name = '" & Replace(strTableName, "'", "''") & "'"
                rst = .OpenRecordset
            End With
            Process(dbDatabase, rst, arrIDs)
            rst.Close()
            With rstCleanUp
                ' The search starts from the current row, which is still the first row of the
                ' table just handled. It lands on the next row that names any other table, so rows
                ' for one table need to sit together in the query's order. NoMatch means every
                ' remaining row names the table already done.
                .FindNext("table_name <> '" & Replace(strTableName, "'", "''") & "'")
                If .NoMatch = True Then
                    Exit Do		 'There are no more tables
                End If
            End With
        Loop

    End Sub

    ''' <summary>
    ''' Applies one table's cleanup rows to every ID in arrIDs. The table is opened by name and
    ''' addressed through an index named after each field_name, so the table must have an index with
    ''' that name. For each row and each ID, Seek is repeated until nothing matches.
    ''' </summary>
    Private Sub Process(ByRef dbDatabase As Dao.Database, ByRef rst As Dao.Recordset, ByRef arrIDs As Object)
        Dim intDevNum As Short
        Dim bContinue As Boolean
        Dim DeviceIDsLBound, DeviceIDsUBound As Integer
        Dim intDeviceID As Short
        Dim vaToken As Object
        Dim rstVoid As Object
        Dim rstTemp As Dao.Recordset
        Dim strSQL As String
        Const strDevConditionSQL As String = "SELECT [forwarding_path_id] FROM ForwardingPoints WHERE [device_id] = "

        ' Array bounds are read once, before the loop. Hunt group cleanup replaces elements in
        ' place and never resizes the array.
        DeviceIDsLBound = LBound(arrIDs)
        DeviceIDsUBound = UBound(arrIDs)

        ' OpenRecordset on a bare table name gives a table-type recordset here, which is what
        ' Index and Seek below require.
        rstTemp = dbDatabase.OpenRecordset(rst.Fields("table_name").Value())

        ' go through the recordset
        Do Until rst.EOF
            With rstTemp
                .Index = rst.Fields("field_name").Value()
                For intDeviceID = DeviceIDsLBound To DeviceIDsUBound
                    bContinue = False
                    ' The loop ends only through NoMatch, so every action has to stop the row from
                    ' matching: Delete removes it, and Default or LookUp overwrites the indexed
                    ' field. For example, with ID 12 in three rows and the action Delete, Seek
                    ' finds and deletes a row three times, then the fourth Seek sets NoMatch.
                    Do Until bContinue = True
                        .Seek("=", arrIDs(intDeviceID))
                        If .NoMatch = True Then
                            bContinue = True
                        Else
                            Select Case rst.Fields("Action").Value
                                Case "Delete"
                                    ' Hunt group tables are not deleted row by row here. The
                                    ' helper deletes the matching rows and renumbers the remaining
                                    ' members, then the same Seek runs again to confirm nothing is
                                    ' left.
                                    If rst.Fields("table_name").Value() = "HuntGroupMembers" _
                                            Or rst.Fields("table_name").Value() = "HuntGroupACDAgentIDs" Then
                                        vaToken = arrIDs(intDeviceID)
                                        CleanupHuntGroupMembersOrIDs(dbDatabase, vaToken, CStr(rst.Fields("table_name").Value()))
                                        ' The helper's DeviceID parameter is ByRef, so whatever it
                                        ' leaves in the token is copied back into the array.
                                        arrIDs(intDeviceID) = vaToken

                                    Else
                                        .Delete()
                                    End If

                                Case "Default"
                                    If rst.Fields("table_name").Value() = "ForwardingPoints" Then
                                        ' dependant field is always forwarding_path_id
                                        strSQL = strDevConditionSQL & CLng(arrIDs(intDeviceID)) & ";"
                                        rstVoid = dbDatabase.OpenRecordset(strSQL)
                                        With rstVoid
                                            If .EOF = True Then
                                                Err.Raise(vbObjectError + 1, "DBAccessServer.Cleanup", "Invalid operation")
                                                Exit Sub
                                            Else
                                                'The path is taken from the row found by Seek,
                                                'so the path being edited is the one reordered
                                                intDevNum = CShort(rstTemp.Fields("forwarding_path_id").Value)
                                            End If
                                        End With
                                        rstVoid.Close()
                                        rstVoid = Nothing
                                    End If

                                    .Edit()
                                    ' Rows are located by their Field object, which resolves to
                                    ' the field name held in the cleanup row. Writing the default
                                    ' changes the indexed value, and this is what ends the Seek
                                    ' loop.
                                    rstTemp.Fields(rst.Fields("field_name")).Value = rst.Fields("Default").Value()
                                    If IsDBNull(rst.Fields("dependant_field_name").Value()) = False Then
                                        If rst.Fields("dependant_field_name").Value() <> "" Then
                                            ' rst.Name is the name of the cleanup recordset. Speed
                                            ' dial and account code cleanup reset the dependent
                                            ' field only when it currently holds 15 or 1
                                            ' respectively; every other query resets it
                                            ' unconditionally.
                                            If rst.Name = strCleanUpSpeedDials Then
                                                If rstTemp.Fields(rst.Fields("dependant_field_name")).Value = 15S Then
                                                    rstTemp.Fields(rst.Fields("dependant_field_name")).Value = rst.Fields("dependant_field_default").Value()
                                                End If
                                            ElseIf rst.Name = strCleanUpAccountCodes Then
                                                If rstTemp.Fields(rst.Fields("dependant_field_name")).Value = 1S Then
                                                    rstTemp.Fields(rst.Fields("dependant_field_name")).Value = rst.Fields("dependant_field_default").Value()
                                                End If
                                            Else
                                                rstTemp.Fields(rst.Fields("dependant_field_name")).Value = rst.Fields("dependant_field_default").Value()
                                            End If
                                        End If
                                    End If
                                    ' Update(1) is a regular DAO update, and it commits both the
                                    ' main field and the dependent field together.
                                    .Update(1)
                                    ' Forwarding points are renumbered only after the edit has
                                    ' been saved, because CleanUpForwardingPoints reopens the path
                                    ' through a fresh query.
                                    If intDevNum <> 0 Then
                                        CleanUpForwardingPoints(dbDatabase, intDevNum)
                                    End If

                                Case "LookUp"
                                    .Edit()
                                    ' The replacement value is chosen by the cleanup row's LookUp
                                    ' column and may come from the row itself or from another
                                    ' table.
                                    rstTemp.Fields(rst.Fields("field_name")).Value = NewValue(rstTemp, rst, dbDatabase)
                                    .Update(1)
                                Case Else
                                    Err.Raise(2)
                            End Select
                        End If
                    Loop
                Next intDeviceID
            End With
            rst.MoveNext()
        Loop
        rstTemp.Close()

    End Sub

    ''' <summary>
    ''' Returns the value written by a LookUp action. Unknown keys raise error 4, and a missing
    ''' PP011 device raises error 3.
    ''' </summary>
    Private Function NewValue(ByRef rstTemp As Dao.Recordset, ByRef rst As Dao.Recordset, ByRef dbDatabase As Dao.Database) As Object
        Dim rstVoid As Dao.Recordset
        Dim vaRetVal As Object

        Select Case (rst.Fields("LookUp").Value())
            Case "Me"
                ' "Me" returns the row's own device_id, which needs the edited table to have that
                ' column.
                vaRetVal = rstTemp.Fields("device_id").Value
            Case "UnusedTrunkGroup"
                rstVoid = dbDatabase.OpenRecordset("Devices")
                With rstVoid
                    ' Devices is opened as a table so it can Seek on its extension index.
                    .Index = "extension"
                    .Seek("=", "PP011")
                    If .NoMatch = True Then
                        Err.Raise(3)
                    End If
                    vaRetVal = rstVoid.Fields("device_id").Value()
                End With
                rstVoid.Close()
            Case "DefaultNetworkGroup"
                ' These saved queries are only opened and their first row read. An empty result
                ' makes the field read fail instead of returning a value.
                rstVoid = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                vaRetVal = rstVoid.Fields("device_id").Value()
                rstVoid.Close()
            Case "NetworkingNetworkGroup"
                rstVoid = dbDatabase.OpenRecordset("QueryNetworkingNetworkGroup", Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                vaRetVal = rstVoid.Fields("device_id").Value()
                rstVoid.Close()
            Case Else
                vaRetVal = CInt(1)
                Err.Raise(4)
        End Select
        NewValue = vaRetVal
    End Function

    ''' <summary>
    ''' Pushes forwarding point entries with device_id 1 to the end of a path, one entry per pass,
    ''' then recurses until none is followed by another device. For example, orders 1 to 4 holding
    ''' A, 1, B, C: the 1 row gets Order 5, B becomes 2, C becomes 3, and the 5 is changed to 4,
    ''' giving A, B, C, 1. The next pass finds no device after the 1 and stops.
    ''' </summary>
    Private Sub CleanUpForwardingPoints(ByRef dbDatabase As Dao.Database, ByRef intFPointNum As Short)
        Dim booDone As Boolean = False
        Dim booFnd As Boolean = False
        Dim rst As Dao.Recordset
        Dim strSQL As String

        strSQL = "SELECT * FROM ForwardingPoints WHERE [forwarding_path_id] = "
        strSQL = strSQL & CStr(intFPointNum)
        ' Sorting by Order lets the scan treat "row after a device 1 row" as "next position in the
        ' path".
        strSQL = strSQL & " ORDER BY [Order];"
        rst = dbDatabase.OpenRecordset(strSQL)
        With rst
            Do Until .EOF = True Or booDone = True
                If .Fields("device_id").Value() = 1 Then
                    booFnd = True
                Else
                    If booFnd = True Then
                        ' The current row is the first other device after a device 1 row, so the
                        ' previous row is that device 1 row.
                        .MovePrevious()
                        .Edit()
                        ' The literals 5 and 4 work as "past the end" and "last slot", which
                        ' matches paths whose Order runs up to 4.
                        .Fields("Order").Value = 5
                        .Update(1)
                        .MoveNext()
                        Do Until .EOF
                            .Edit()
                            .Fields("Order").Value = .Fields("Order").Value() - 1
                            .Update(1)
                            .MoveNext()
                        Loop
                        ' Editing rows does not re-sort the dynaset, so a full rescan is needed to
                        ' find the temporarily numbered row.
                        .MoveFirst()
                        Do Until .EOF
                            If .Fields("Order").Value = 5 Then
                                .Edit()
                                .Fields("Order").Value = 4
                                .Update(1)
                            End If
                            .MoveNext()
                        Loop
                        booDone = True
                    End If
                End If
                If booDone = False Then
                    .MoveNext()
                End If
            Loop
        End With
        rst.Close()
        If booDone = True Then
            ' Every pass reopens the path in its new order. Recursion stops once a pass reaches
            ' EOF without moving anything.
            CleanUpForwardingPoints(dbDatabase, intFPointNum)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the rows that reference DeviceID and closes the gap in Order inside the same group.
    ''' The ORDER BY keeps each group's rows together, sorted by order, so the rows after a deleted
    ''' one are its successors in that group. HuntGroupMembers matches on member_device_id and
    ''' HuntGroupACDAgentIDs on device_id.
    ''' </summary>
    Private Sub CleanupHuntGroupMembersOrIDs(ByRef dbDatabase As Dao.Database, ByRef DeviceID As Object, ByVal strTableName As String)
        Dim DeleteRecord As Boolean
        Dim OrderHookedOnToDeleted As Boolean
        Dim DeleteDeviceValue As String = "member_device_id"
        Dim OrderValue As Integer
        Dim rst As Dao.Recordset
        Dim strSQL As String

        If strTableName = "HuntGroupMembers" Then
            strSQL = "SELECT * From HuntGroupMembers  ORDER BY HuntGroupMembers.device_id, HuntGroupMembers.order "
        Else
            strSQL = "SELECT * From HuntGroupACDAgentIDs  ORDER BY HuntGroupACDAgentIDs.hunt_group_id, HuntGroupACDAgentIDs.order "
            DeleteDeviceValue = "device_id"
        End If

        rst = dbDatabase.OpenRecordset(strSQL)

        With rst
            DeleteRecord = False
            Do Until DeleteRecord = True Or .EOF = True
                ' FindFirst searches again from the top each time, so a match earlier than the
                ' current position is still found after rows have been renumbered.
                .FindFirst(DeleteDeviceValue & "= " & CLng(DeviceID))
                If .NoMatch = True Then
                    DeleteRecord = True
                Else
                    ' Despite its name, OrderValue holds the first column of the deleted row.
                    ' Following rows are treated as the same group while their first column equals
                    ' it, which relies on the first column being the one the query sorts by first.
                    OrderValue = CInt(.Fields(0).Value())
                    .Delete()
                    .MoveNext()
                    OrderHookedOnToDeleted = False
                    Do Until .EOF = True Or OrderHookedOnToDeleted = True
                        If .Fields(0).Value() = OrderValue Then
                            .Edit()
                            ' For example, members at orders 1, 2 and 3 where 2 is deleted: the
                            ' row at 3 becomes 2 and the loop stops at the next group.
                            .Fields("Order").Value = .Fields("Order").Value() - 1
                            .Update(1)
                        Else
                            OrderHookedOnToDeleted = True
                        End If
                        .MoveNext()
                    Loop
                End If
            Loop
        End With
        rst.Close()
    End Sub

    ''' <summary>
    ''' Codes 29, 30 and 32 have no case here, so for DHCP object types swapping raises error 1 just
    ''' like an unknown code.
    ''' </summary>
    Public Sub SwapReferences(ByRef dbDatabase As Dao.Database, ByRef nOldID As Integer, ByRef nNewID As Integer, ByRef intObjType As Short)
        Dim rstCleanup As Dao.Recordset = Nothing
        Select Case intObjType
            Case 1
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpDevices, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 6
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpBoards, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 10
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpSpeedDials, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 7
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpAccountCodes, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 3
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpKeymapsDSS, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 4
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpKeymapsKeyset, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 17
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpKeymapsDSSACP, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 22
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpIPCallConfigs, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 23
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpSIPGateways, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 25
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpMoHProfiles, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 26
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpFileBasedMoHs, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 5
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpSystemAccounts, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 27
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpPhoneApplications, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case 28
                rstCleanup = dbDatabase.OpenRecordset(strCleanUpPhoneApplicationProfiles, Dao.RecordsetTypeEnum.dbOpenDynaset)
            Case Else
                Err.Raise(1)
        End Select

        ProcessSwapReferences(dbDatabase, rstCleanup, nOldID, nNewID)

        rstCleanup.Close()

    End Sub

    ''' <summary>
    ''' Uses the same table grouping as ProcessCleanUpRecords: filter to one table_name, process it,
    ''' then FindNext to the next different name.
    ''' </summary>
    Private Sub ProcessSwapReferences(ByRef dbDatabase As Dao.Database, ByRef rstCleanUp As Dao.Recordset, nOldID As Integer, nNewID As Integer)
        Do Until rstCleanUp.EOF
            Dim strTableName As String
            Dim rst As Dao.Recordset
            strTableName = CStr(rstCleanUp.Fields("table_name").Value)
            With rstCleanUp
                .Filter = "table_name = '" & Replace(strTableName, "'", "''") & "'"
                rst = .OpenRecordset
            End With
            ProcessSwap(dbDatabase, rst, nOldID, nNewID)
            rst.Close()
            With rstCleanUp
                .FindNext("table_name <> '" & Replace(strTableName, "'", "''") & "'")
                If .NoMatch = True Then
                    Exit Do		 'There are no more tables
                End If
            End With
        Loop

    End Sub
    ''' <summary>
    ''' Replaces nOldID with nNewID in each field listed for one table. The table is opened as a
    ''' dynaset because FindFirst and FindNext need one.
    ''' </summary>
    Private Sub ProcessSwap(ByRef dbDatabase As Dao.Database, ByRef rst As Dao.Recordset, nOldID As Integer, nNewID As Integer)
        Dim rstTemp As Dao.Recordset
        Dim strSelect As String
        Dim intPPIDPP051 As Integer
        Dim intPPIDPP052 As Integer

        ' The PP051 and PP052 devices are looked up first, and rows whose user_extension_list_id
        ' matches either device are left out of the swap. Each lookup expects the device to exist.
        If rst.Fields("table_name").Value() = "UserExtensionListExtensions" Then
            strSelect = "SELECT device_id FROM Devices WHERE [extension] = ""PP051"";"
            rstTemp = dbDatabase.OpenRecordset(strSelect, Dao.RecordsetTypeEnum.dbOpenDynaset)
            intPPIDPP051 = CInt(rstTemp.Fields("device_id").Value)
            rstTemp.Close()
            strSelect = "SELECT device_id FROM Devices WHERE [extension] = ""PP052"";"
            rstTemp = dbDatabase.OpenRecordset(strSelect, Dao.RecordsetTypeEnum.dbOpenDynaset)
            intPPIDPP052 = CInt(rstTemp.Fields("device_id").Value)
            rstTemp.Close()
            strSelect = "SELECT * FROM " & rst.Fields("table_name").Value & " WHERE [user_extension_list_id] <>  " & intPPIDPP051 & " AND [user_extension_list_id] <>  " & intPPIDPP052
            rstTemp = dbDatabase.OpenRecordset(strSelect, Dao.RecordsetTypeEnum.dbOpenDynaset)
        Else
            ' These two tables are skipped completely and are never opened.
            If rst.Fields("table_name").Value() = "IPNetworkConfigurations" Then
                Exit Sub
            End If
            If rst.Fields("table_name").Value() = "StationsVolatile" Then
                Exit Sub
            End If
            strSelect = "SELECT * FROM " & rst.Fields("table_name").Value
            rstTemp = dbDatabase.OpenRecordset(strSelect, Dao.RecordsetTypeEnum.dbOpenDynaset)
        End If

        ' go through the recordset
        Do Until rst.EOF
            ' The criterion is a plain numeric comparison on the listed field, for example
            ' "device_id = 12".
            strSelect = "" & rst.Fields("field_name").Value() & " = " & nOldID
            rstTemp.FindFirst(strSelect)
            Do Until rstTemp.NoMatch
                rstTemp.Edit()
                rstTemp.Fields(rst.Fields("field_name")).Value = nNewID
                ' Once the update is saved, the row no longer matches, so FindNext moves on to the
                ' next row holding nOldID until NoMatch ends the loop.
                rstTemp.Update(1)
                rstTemp.FindNext(strSelect)
            Loop
            rst.MoveNext()
        Loop
        rstTemp.Close()

    End Sub
End Module
