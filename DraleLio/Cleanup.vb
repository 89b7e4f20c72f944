' Removes or rewrites references to deleted objects in an Access database through DAO.
' CleanDatabase picks a cleanup rule set by the numeric object type, ProcessCleanUpRecords splits
' its rows by target table, and Process seeks each given ID in that table. For each match it
' deletes the row, resets fields to defaults, or writes a value looked up by NewValue. Deleting
' hunt group rows and resetting forwarding points also renumber the Order column of the remaining
' rows in the same group or path.
Option Explicit On


Module Cleanup

    ''' <summary>
    ''' Names of rule sets opened from the database. Process reads table_name, field_name, Action,
    ''' Default, dependant_field_name, dependant_field_default and LookUp from each row, and
    ''' compares recordset names with the speed-dial and account-code names.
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

    ''' <summary>
    ''' arrIDs holds the IDs of deleted objects and is walked from LBound to UBound. An intObjType
    ''' with no matching case raises error 1, which has no handler here and so reaches the caller.
    ''' </summary>
    Public Sub CleanDatabase(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database,
                             ByRef arrIDs As Object,
                             ByRef intObjType As Short)

        Dim rstCleanUp As Microsoft.Office.Interop.Access.Dao.Recordset = Nothing

        Select Case intObjType
            Case 1
                ' A dynaset is needed because ProcessCleanUpRecords uses Filter and FindNext on
                ' this recordset.
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpDevices, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 6
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpBoards, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 10
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpSpeedDials, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 7
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpAccountCodes, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 3
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpKeymapsDSS, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 4
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpKeymapsKeyset, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 17
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpKeymapsDSSACP, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 22
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpIPCallConfigs, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case 23
                rstCleanUp = dbDatabase.OpenRecordset(strCleanUpSIPGateways, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

            Case Else
                Err.Raise(1)
        End Select

        ProcessCleanUpRecords(dbDatabase, rstCleanUp, arrIDs)

        rstCleanUp.Close()

    End Sub

    ''' <summary>
    ''' Hands Process one table at a time by taking the table name of the current row and opening a
    ''' filtered copy holding only that table's rule rows.
    ''' </summary>
    Private Sub ProcessCleanUpRecords(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database,
                                      ByRef rstCleanUp As Microsoft.Office.Interop.Access.Dao.Recordset,
                                      ByRef arrIDs As Object)

        On Error GoTo PROC_ERR

        Dim rstTableChanges As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strTableName As String

        Do Until rstCleanUp.EOF
            strTableName = CStr(rstCleanUp.Fields("table_name").Value)

            ' This is the same object as rstCleanUp. Filter only affects recordsets opened from it
            ' afterwards, so rstCleanUp keeps its position, and the variable is then replaced by
            ' the filtered copy.
            rstTableChanges = rstCleanUp
            With rstTableChanges
                .Filter = "table_name = '" & strTableName & "'"

                rstTableChanges = .OpenRecordset

                Process(dbDatabase, rstTableChanges, arrIDs)

                rstTableChanges.Close()

            End With

            ' Searches forward from the current row for the first row of another table. Rows for
            ' one table must be adjacent, because a name that reappears after a different one is
            ' processed again.
            rstCleanUp.FindNext("NOT table_name = '" & strTableName & "'")
            If rstCleanUp.NoMatch = True Then Exit Do
        Loop

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' When HandleException returns True the failing statement is retried; otherwise the
        ' routine exits without processing further tables.
        If HandleException("ProcessCleanUpRecords") Then Resume
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Applies every rule row in rst to the single table they name, for every ID in arrIDs.
    ''' </summary>
    Private Sub Process(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database,
                        ByRef rst As Microsoft.Office.Interop.Access.Dao.Recordset,
                        ByRef arrIDs As Object)

        Dim intFPointNum As Short

        On Error GoTo PROC_ERR

        Dim blnDone As Boolean
        Dim intIndex As Short

        Dim lngLBound As Integer = LBound(arrIDs)
        Dim lngUBound As Integer = UBound(arrIDs)

        Dim rstFPointUpdate As Microsoft.Office.Interop.Access.Dao.Recordset
        ' Opened by table name so it is a table-type recordset, which Index and Seek require.
        Dim rstTableUpdate As Microsoft.Office.Interop.Access.Dao.Recordset = dbDatabase.OpenRecordset(CStr(rst.Fields("table_name").Value))
        Dim strFPointQuery As String = "SELECT [forwarding_path_id] FROM ForwardingPoints WHERE [device_id] = "
        Dim strFPointSQL As String
        Dim blnFPointEOF As Boolean

        With rst ' Changes

            Dim rstTemp As Microsoft.Office.Interop.Access.Dao.Recordset

            Do Until .EOF ' Changes

                rstTemp = rstTableUpdate ' TAble with miss count members
                With rstTemp

                    ' field_name must also be the name of an index on the table.
                    .Index = CStr(rst.Fields("field_name").Value)

                    ' Bounds outside the Short range overflow here.
                    For intIndex = CShort(lngLBound) To CShort(lngUBound) ' Array of deleted ids

                        blnDone = False

                        ' The loop ends only when Seek finds no row. Each action must therefore
                        ' take the row out of the match by deleting it or changing the indexed
                        ' value.
                        Do Until blnDone = True

                            .Seek("=", arrIDs(intIndex))

                            If .NoMatch = True Then

                                blnDone = True

                            Else

                                Select Case rst.Fields("Action").Value

                                    Case "Delete"

                                        ' Hunt group rows are deleted through a separate routine
                                        ' so the Order of the remaining members in each group is
                                        ' renumbered.
                                        If rst.Fields("table_name").Value = "HuntGroupMembers" Or rst.Fields("table_name").Value = "HuntGroupACDAgentIDs" Then
                                            CleanupHuntGroupMembersOrIDs(dbDatabase, arrIDs(intIndex), CStr(rst.Fields("table_name").Value))
                                        Else
                                            .Delete()
                                        End If

                                    Case "Default"

                                        If rst.Fields("table_name").Value = "ForwardingPoints" Then

                                            ' The ID is appended unquoted, so it must be numeric.
                                            strFPointSQL = strFPointQuery & arrIDs(intIndex) & ";"
                                            rstFPointUpdate = dbDatabase.OpenRecordset(strFPointSQL)

                                            With rstFPointUpdate
                                                If Not .EOF Then
                                                    ' The path number is read from the row Seek found.
                                                    ' The query only confirms that the ID has at least
                                                    ' one forwarding point.
                                                    intFPointNum = CShort(rstTableUpdate.Fields("forwarding_path_id").Value)
                                                Else
                                                    ' Control passes to PROC_ERR, where rstFPointUpdate
                                                    ' is not closed.
                                                    Err.Raise(vbObjectError + 1, "DBAccessServer.Cleanup", "Invalid operation")
                                                    GoTo PROC_EXIT
                                                End If

                                                .Close()

                                            End With

                                        End If

                                        .Edit()
                                        rstTableUpdate.Fields(rst.Fields("field_name")).Value = rst.Fields("Default").Value

                                        ' blnFPointEOF is True when no dependent field is named,
                                        ' that is when the column is Null or empty.
                                        If IsDBNull(rst.Fields("dependant_field_name").Value) Then
                                            blnFPointEOF = True
                                        Else
                                            blnFPointEOF = (rst.Fields("dependant_field_name").Value = "")
                                        End If

                                        If blnFPointEOF = False Then
                                            ' Speed-dial rules reset the dependent field only
                                            ' while it holds 15, and account-code rules only while
                                            ' it holds 1; every other rule set resets it
                                            ' unconditionally.
                                            If rst.Name = strCleanUpSpeedDials Then

                                                If rstTableUpdate.Fields(rst.Fields("dependant_field_name")).Value = 15S Then
                                                    rstTableUpdate.Fields(rst.Fields("dependant_field_name")).Value = rst.Fields("dependant_field_default").Value
                                                End If

                                            ElseIf rst.Name = strCleanUpAccountCodes Then

                                                If rstTableUpdate.Fields(rst.Fields("dependant_field_name")).Value = 1S Then
                                                    rstTableUpdate.Fields(rst.Fields("dependant_field_name")).Value = rst.Fields("dependant_field_default").Value
                                                End If

                                            Else

                                                rstTableUpdate.Fields(rst.Fields("dependant_field_name")).Value = rst.Fields("dependant_field_default").Value

                                            End If

                                        End If

                                        .Update()

                                        ' Any non-zero path number counts as True and triggers
                                        ' renumbering, which only happens after Update has saved
                                        ' the new value.
                                        If intFPointNum Then
                                            CleanUpForwardingPoints(dbDatabase, intFPointNum)
                                        End If

                                    Case "LookUp"

                                        .Edit()
                                        ' NewValue reads the row currently being edited, so the
                                        ' "Me" lookup returns that row's own device_id.
                                        rstTableUpdate.Fields(rst.Fields("field_name")).Value = NewValue(rstTableUpdate, rst, dbDatabase)
                                        .Update()

                                    Case Else

                                        Err.Raise(2)

                                End Select

                            End If

                        Loop

                    Next intIndex

                End With

                rst.MoveNext()

            Loop

            rstTableUpdate.Close()

        End With

PROC_EXIT:
        Exit Sub

PROC_ERR:
        If HandleException("Process") Then Resume
        ' Reached only when the handler does not retry; the table recordset is closed before
        ' leaving.
        If Not rstTableUpdate Is Nothing Then rstTableUpdate.Close()
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Chooses a replacement value by the rule's LookUp column. Errors raised here propagate to the
    ''' handler in Process.
    ''' </summary>
    Private Function NewValue(ByRef rstTemp As Microsoft.Office.Interop.Access.Dao.Recordset,
                              ByRef rst As Microsoft.Office.Interop.Access.Dao.Recordset,
                              ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database) As Object

        Dim objNewValue As Object = Nothing
        Dim rstQuery As Microsoft.Office.Interop.Access.Dao.Recordset

        With rst

            Select Case .Fields("LookUp").Value
                Case "Me"

                    objNewValue = rstTemp.Fields("device_id").Value

                Case "UnusedTrunkGroup"

                    rstQuery = dbDatabase.OpenRecordset("Devices")
                    With rstQuery
                        .Index = "extension"
                        ' Seeks a fixed extension through the extension index. If no device has
                        ' it, the recordset is closed and error 3 is raised.
                        .Seek("=", "PP011")

                        If .NoMatch = True Then .Close() : Err.Raise(3)

                        objNewValue = rstQuery.Fields("device_id").Value

                    End With

                    rstQuery.Close()

                Case "DefaultNetworkGroup"

                    ' Takes device_id from the first row of the saved query.
                    rstQuery = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                    objNewValue = rstQuery.Fields("device_id").Value
                    rstQuery.Close()

                Case "NetworkingNetworkGroup"

                    rstQuery = dbDatabase.OpenRecordset("QueryNetworkingNetworkGroup", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                    objNewValue = rstQuery.Fields("device_id").Value
                    rstQuery.Close()

                Case Else

                    Err.Raise(4)

            End Select

        End With

        Return objNewValue

    End Function

    ''' <summary>
    ''' Moves forwarding points with device_id 1 behind the other points of the path, keeping Order
    ''' contiguous. For example, Orders 1 to 4 holding A, 1, B, C: at B, the device-1 row is parked
    ''' at 5; B and C drop to 2 and 3; then 5 becomes 4, giving A, B, C, 1.
    ''' </summary>
    Private Sub CleanUpForwardingPoints(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database,
                                        ByRef intFPointNum As Short)

        Dim blnDeleted As Boolean = False
        Dim blnFoundID1 As Boolean = False
        Dim rst As Microsoft.Office.Interop.Access.Dao.Recordset

        Dim strSQL As String = "SELECT * FROM ForwardingPoints WHERE [forwarding_path_id] = "
        strSQL = strSQL & CStr(intFPointNum)
        strSQL = strSQL & " ORDER BY [Order];"
        rst = dbDatabase.OpenRecordset(strSQL)

        With rst

            ' Rows come sorted by Order, so the first row that is not device 1 after a device-1
            ' row is where the shift starts.
            Do Until .EOF Or blnDeleted

                If .Fields("device_id").Value = 1I Then
                    blnFoundID1 = True
                ElseIf blnFoundID1 Then

                    ' Steps back to the device-1 row just passed and parks it at Order 5, above
                    ' the renumbered range.
                    .MovePrevious()
                    .Edit()
                    .Fields("Order").Value = 5I
                    .Update()
                    .MoveNext()

                    ' Every later row moves up one place to fill the gap.
                    Do Until .EOF
                        .Edit()
                        .Fields("Order").Value = .Fields("Order").Value - 1
                        .Update()
                        .MoveNext()
                    Loop

                    .MoveFirst()

                    Do Until .EOF
                        If .Fields("Order").Value = 5I Then
                            .Edit()
                            .Fields("Order").Value = 4I
                            .Update()
                        End If
                        .MoveNext()
                    Loop

                    blnDeleted = True

                End If

                If blnDeleted = False Then
                    .MoveNext()
                End If

            Loop

        End With

        rst.Close()

        If blnDeleted = True Then
            ' Each pass moves only one device-1 row, so the routine recurses until a pass finds no
            ' other device after a device-1 row.
            CleanUpForwardingPoints(dbDatabase, intFPointNum)
        End If

    End Sub

    ''' <summary>
    ''' Deletes every row whose device field equals DeviceID and closes the gap in Order within that
    ''' row's group. The table name chooses the matched column: member_device_id for
    ''' HuntGroupMembers, device_id for HuntGroupACDAgentIDs.
    ''' </summary>
    Private Sub CleanupHuntGroupMembersOrIDs(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByVal DeviceID As Object, ByVal strTableName As String)

        '--- Renumber the Order field in the Hunt Group Members/Hunt Group ACD Agent IDs table

        On Error GoTo PROC_ERR

        Dim blnDeviceDeleted As Boolean
        Dim blnLoopDone As Boolean
        Dim strFieldName As String = "member_device_id"
        Dim intDeletedDevice_HuntGroupMember As Integer
        Dim rst As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String

        If strTableName = "HuntGroupMembers" Then
            strSQL = "SELECT * From HuntGroupMembers " &
                     " ORDER BY HuntGroupMembers.device_id, HuntGroupMembers.order "
        Else
            strSQL = "SELECT * From HuntGroupACDAgentIDs " &
                     " ORDER BY HuntGroupACDAgentIDs.hunt_group_id, HuntGroupACDAgentIDs.order "
            strFieldName = "device_id"
        End If

        ' Rows are sorted by group and Order, so all members of one group follow each other in
        ' Order sequence.
        rst = dbDatabase.OpenRecordset(strSQL)

        With rst

            blnDeviceDeleted = False

            Do Until blnDeviceDeleted = True Or .EOF

                ' Each pass restarts from the first row, so the routine stops only when no row
                ' with the ID remains.
                .FindFirst(strFieldName & "= " & DeviceID)

                If .NoMatch = True Then
                    blnDeviceDeleted = True
                Else
                    ' The first column holds the group key that the following loop compares
                    ' against.
                    intDeletedDevice_HuntGroupMember = CInt(.Fields(0).Value)

                    .Delete()
                    ' After Delete there is no current record. MoveNext goes to the row after the
                    ' deleted one, which is the next member of the same group if there is one.
                    .MoveNext()

                    blnLoopDone = False

                    Do Until .EOF Or blnLoopDone = True

                        ' For example, if a group has Orders 1, 2 and 3 and the row at 2 is
                        ' deleted, the row at 3 becomes 2; the loop stops at the first row of
                        ' another group.
                        If .Fields(0).Value = intDeletedDevice_HuntGroupMember Then
                            .Edit()
                            .Fields("Order").Value = .Fields("Order").Value - 1
                            .Update()
                        Else
                            blnLoopDone = True
                        End If

                        .MoveNext()
                    Loop

                End If

            Loop

        End With

        rst.Close()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        If HandleException("CleanupHuntGroupMembersOrIDs") Then Resume
        Resume PROC_EXIT

    End Sub

End Module
