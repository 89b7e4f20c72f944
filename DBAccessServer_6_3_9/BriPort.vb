' Adds and removes the database rows that describe one BRI port on a board, working through a DAO
' Database passed in by the caller. DoTask is the entry point: it picks Add_QueryBriPorts or
' Remove_QueryBriPorts by task id. Neither private routine has its own handler, so any error
' raised in them lands in DoTask's handler, which shows ErrorMessageBox and returns Err.Number;
' success returns 0. Adding first creates each row through AddGenericTable.Add and then sets its
' columns with UPDATE statements keyed on board_id and port, so each UPDATE has to follow the Add
' that makes its row. Removing passes the task data to Del_GenericTable for each port table and
' adds back fresh PortsInfo and PortsErrorUpdate rows.
Imports Microsoft.Office.Interop.Access.Dao
'
<System.Runtime.InteropServices.ProgId("BriPort_NET.BriPort")> _
Public Class BriPort
    '*****************************************************************************************
    '*
    '*    Interface Functions
    '*
    '*****************************************************************************************
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nBoardType As Short, ByRef arrTaskData As Object) As Integer
        '
        '
        On Error GoTo ErrorHandler
        '
        '
        Select Case lTaskId
            '
            'Task 14: Add_BriPorts
        Case eTask.lAdd_QueryBriPorts
            ' For this task the array is read as one-dimensional: board id, port, reference clock
            ' list type and switch type sit in elements 0 to 3.
            Call Add_QueryBriPorts(dbCurrent, nBoardType, arrTaskData)
            '
            '
            'Task 15: Remove_BriPorts
        Case eTask.lRemove_QueryBriPorts
            ' For this task the array is read as two-dimensional, with board id and port taken
            ' from its first row.
            Call Remove_QueryBriPorts(dbCurrent, nBoardType, arrTaskData)
            '
        Case Else
            ' Reaching this branch jumps to ErrorHandler, so DoTask returns -2147221503 instead of
            ' 0.
            Err.Raise(-2147221503, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
        End Select
        '
        'Set the return value (return code) to success.
        DoTask = 0
        '
    ErrorHandler_Exit:
        '
        Exit Function
    ' Nothing already run by the called routine is undone here, so rows added or updated before
    ' the failure stay in the database.
    ErrorHandler:
        Call ErrorMessageBox()
        '
        'Set the return value (return code) to the error number.
        DoTask = Err.Number
        '
        Resume ErrorHandler_Exit
    End Function
    '
    '*****************************************************************************************
    '*
    '*    Private Functions
    '*
    '*****************************************************************************************
    '
    Private Sub Add_QueryBriPorts(ByRef dbDatabase As Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
        '=====================================================================
        '=        Local Variables Declaration and Data Initialization        =
        '=====================================================================
        Dim btBoardId As Byte
        '
        Dim btClockingMode As Byte
        '
        Dim btPort As Byte
        '
        Dim iCallTypeId As Short
        '
        Dim iChannelId As Short
        '
        Dim btNumberOfBriSubSystems As Byte
        '
        Dim iNumberPlanId As Short
        '
        Dim iNumberTypeId As Short
        '
        Dim iBriSubSystemId As Short
        '
        Dim iReferenceClockListType As Short
        '
        Dim switch_type As Short
        '
        Dim btSwitchTypeId As Byte
        '
        Dim btCallingPartyNumberPlan As Byte
        '
        Dim btCallingPartyNumberType As Byte
        '
        Dim iDisconnectT305Timer As Short
        '
        Dim iDay As Short
        '
        Dim iHour As Short
        '
        Dim strCallingPartyNamePropMeth As String
        '
        Dim strsql As String
        '
        Dim objBriPortsTable As New AddGenericTable
        '
        Dim objBriPortsInfoTable As New AddGenericTable
        '
        Dim objISDNPortsTable As New AddGenericTable
        '
        Dim objBRITeiTable As New AddGenericTable
        '
        Dim objBRIDailyErrorCountsTable As New AddGenericTable
        '
        Dim objBRIHourlyErrorCountsTable As New AddGenericTable
        '
        Dim objT1CallTypeTable As New AddGenericTable
        '=====================================================================
        '=                  End of Variables Declaration                     =
        '=====================================================================
        '
        '
        '*****************************************************************************************
        '*
        '*    Insert BriPort data into every access table
        '*
        '*****************************************************************************************
        '
        btBoardId = arrTaskData(0)
        btPort = arrTaskData(1)
        iReferenceClockListType = arrTaskData(2)
        ' switch_type chooses the ISDNPorts defaults below; for example, switch_type 2 gives
        ' switch_type_id 14, numbering type and plan 0, and a T305 timer of 30.
        switch_type = arrTaskData(3)
        '
        '
        If iReferenceClockListType = 606 Or iReferenceClockListType = 593 _
            Or iReferenceClockListType = 896 Then
            '
            '
            Dim qdQueryDef As QueryDef
            ' Only reference clock list types 606, 593 and 896 get clock ordering and T1CallType,
            ' BRIPortsInfo and BRITei rows; every other port gets only the ISDNPorts, BRIPorts and
            ' error count rows.
            Dim rs As Recordset
            ' The query runs with clocking mode 2 first and is reopened with mode 1 only if it
            ' returns no rows, so btClockingMode ends as whichever mode was queried last.
            qdQueryDef = dbDatabase.QueryDefs("QueryT1ReferenceClockListByType")

            '
            btClockingMode = 2
            '
            qdQueryDef.Parameters(0).Value = btClockingMode
            rs = qdQueryDef.OpenRecordset(RecordsetTypeEnum.dbOpenForwardOnly)
            '
            If rs.EOF Then
                rs.Close()
                btClockingMode = 1
                qdQueryDef.Parameters(0).Value = btClockingMode
                rs = qdQueryDef.OpenRecordset(RecordsetTypeEnum.dbOpenForwardOnly)
            End If
            '
            If (Not rs.EOF) Then
                ' MaxOfOrder is read from the first row only and stored in a Byte, so a value
                ' above 255 raises an overflow that DoTask returns as its code.
                btNumberOfBriSubSystems = rs.Fields("MaxOfOrder").Value
            Else
                ' With no rows for either mode the maximum counts as 0, so the port gets Order 1.
                btNumberOfBriSubSystems = 0
            End If

            rs.Close()
            '
            strsql = "UPDATE PortsInfo SET PortsInfo.reference_clock_list_type = " & btClockingMode
            ' The chosen mode, 2 or 1, is written to the port's PortsInfo row even when neither
            ' query found rows.
            strsql = strsql & " WHERE PortsInfo.board_id = " & btBoardId
            strsql = strsql & " AND PortsInfo.port = " & btPort
            dbDatabase.Execute(strsql)
            '
            strsql = "UPDATE PortsInfo SET PortsInfo.Order = " & btNumberOfBriSubSystems + 1
            ' Because + binds tighter than &, the sum is computed before concatenation; MaxOfOrder
            ' 3 gives Order 4, which places the port after the last entry.
            strsql = strsql & " WHERE PortsInfo.board_id = " & btBoardId
            strsql = strsql & " AND PortsInfo.port = " & btPort
            dbDatabase.Execute(strsql)
            '
            '
            'Insert data into T1CallType table
            '
            For iCallTypeId = 1 To 11
                'populate T1 call type table
                objT1CallTypeTable.Add(dbDatabase, "T1CallType", btBoardId, btPort, iCallTypeId)
                '
                Select Case iCallTypeId
                    '
                Case 1
                    ' Each id from 1 to 11 hits exactly one case, so plan and type never carry
                    ' over from the previous pass; for example, id 1 gets plan 1 and type 4, and
                    ' ids 3 and 4 get 0 and 0.
                    iNumberPlanId = 1
                    iNumberTypeId = 4
                    '
                Case 2, 5, 6, 7, 8, 11
                    iNumberPlanId = 1
                    iNumberTypeId = 2
                    '
                Case 3, 4
                    iNumberPlanId = 0
                    iNumberTypeId = 0
                    '
                Case 9, 10
                    iNumberPlanId = 1
                    iNumberTypeId = 1
                    '
                End Select
                ''
                'Populate T1CallType table
                '
                strsql = "UPDATE T1CallType SET T1CallType.number_plan = " & iNumberPlanId
                strsql = strsql & ", [number_type] = " & iNumberTypeId
                strsql = strsql & " WHERE T1CallType.board_id = " & btBoardId
                strsql = strsql & " AND T1CallType.port = " & btPort
                strsql = strsql & " AND T1CallType.call_type_id = " & iCallTypeId
                ' The row matched here is the one Add created at the top of this pass for the same
                ' board, port and call type.
                dbDatabase.Execute(strsql)
            Next iCallTypeId
            '
            'set default call type for each call type channel
            iBriSubSystemId = 2
            ',upadte BRIPorts  info table
            If Not switch_type = 1 _
            And Not switch_type = 8 _
            And Not switch_type = 5 Then
                ' BRIPortsInfo rows for channels 1 and 2 are added only when switch_type is not 1,
                ' 8 or 5, while BRITei rows for both channels are added in every case inside this
                ' branch.
                For iChannelId = 1 To iBriSubSystemId
                    objBriPortsInfoTable.Add(dbDatabase, "BRIPortsInfo", btBoardId, btPort, iChannelId)
                Next
            End If
            '
            For iChannelId = 1 To iBriSubSystemId
                objBRITeiTable.Add(dbDatabase, "BRITei", btBoardId, btPort, iChannelId)
            Next
            '
        End If

        ' Insert data into isdnports
        '
        objISDNPortsTable.Add(dbDatabase, "ISDNPorts", btBoardId, btPort, Nothing)
        ' K is set to 1 on the ISDNPorts row that Add created just before, for every port added.
        strsql = "UPDATE ISDNPorts SET ISDNPorts.K = 1"
        strsql = strsql & " WHERE ISDNPorts.board_id = " & btBoardId
        strsql = strsql & " AND ISDNPorts.port = " & btPort
        dbDatabase.Execute(strsql)

        If switch_type = 1 _
        Or switch_type = 5 Then
            ' Only switch types 1 and 5 get co_provides_progress_tones set to True; the others
            ' keep whatever Add gave the row.
            strsql = "UPDATE ISDNPorts SET ISDNPorts.co_provides_progress_tones = True"
            strsql = strsql & " WHERE ISDNPorts.board_id = " & btBoardId
            strsql = strsql & " AND ISDNPorts.port = " & btPort
            dbDatabase.Execute(strsql)
        End If

        'insert data into BriPorts  table

        objBriPortsTable.Add(dbDatabase, "BRIPorts", btBoardId, btPort, Nothing)

        ' The default of 12 applies to any switch_type other than 1, 2, 5 or 8; for example,
        ' switch_type 3 gives 12.
        btSwitchTypeId = 12
        If switch_type = 1 Or switch_type = 5 Or switch_type = 8 Then
            btSwitchTypeId = 8
        ElseIf switch_type = 2 Then
            btSwitchTypeId = 14
        End If

        'populate the switch type
        strsql = "UPDATE ISDNPorts SET ISDNPorts.switch_type_id = " & btSwitchTypeId
        strsql = strsql & " WHERE ISDNPorts.board_id = " & btBoardId
        strsql = strsql & " AND ISDNPorts.port = " & btPort
        dbDatabase.Execute(strsql)
        '
        strCallingPartyNamePropMeth = "False "
        ' At this point btSwitchTypeId can only be 8, 12 or 14, so 12 gives True and 8 or 14 give
        ' False.
        Select Case btSwitchTypeId
            Case 2, 12, 13, 20, 21, 26, 34
                ' The trailing space matters because the WHERE clause appended next starts without
                ' one.
                strCallingPartyNamePropMeth = "True "
            Case 5, 8, 14, 23, 55, 56
                strCallingPartyNamePropMeth = "False "
        End Select
        'populating the calling name propagation method
        strsql = "UPDATE ISDNPorts SET ISDNPorts.calling_name_propagation_method = " & strCallingPartyNamePropMeth
        strsql = strsql & "WHERE ISDNPorts.board_id = " & btBoardId
        strsql = strsql & " AND ISDNPorts.port = " & btPort
        dbDatabase.Execute(strsql)


        '
        'populate the calling_party_number_type
        btCallingPartyNumberType = 2
        btCallingPartyNumberPlan = 1
        '
        If switch_type = 1 Or switch_type = 5 Or switch_type = 8 Or switch_type = 2 Then
            ' Switch types 1, 5, 8 and 2 get numbering type and plan 0, and every other switch
            ' type keeps type 2 and plan 1.
            btCallingPartyNumberType = 0
            btCallingPartyNumberPlan = 0
        End If
        strsql = "UPDATE ISDNPorts SET ISDNPorts.calling_party_number_type = " & btCallingPartyNumberType
        strsql = strsql & " WHERE ISDNPorts.board_id = " & btBoardId
        strsql = strsql & " AND ISDNPorts.port = " & btPort
        dbDatabase.Execute(strsql)
        '
        strsql = "UPDATE ISDNPorts SET ISDNPorts.calling_party_numbering_plan = " & btCallingPartyNumberPlan
        strsql = strsql & " WHERE ISDNPorts.board_id = " & btBoardId
        strsql = strsql & " AND ISDNPorts.port = " & btPort
        dbDatabase.Execute(strsql)
        '
        iDisconnectT305Timer = 15
        If switch_type = 2 Then
            ' Only switch_type 2 gets a T305 timer of 30; all others get 15.
            iDisconnectT305Timer = 30
        End If
        '
        'populating disconnect_T305_timer
        strsql = "UPDATE ISDNPorts SET ISDNPorts.disconnect_T305_timer = " & iDisconnectT305Timer
        strsql = strsql & " WHERE ISDNPorts.board_id = " & btBoardId
        strsql = strsql & " AND ISDNPorts.port = " & btPort
        dbDatabase.Execute(strsql)

        'insert daily error counts table
        For iDay = 1 To 8
            ' Each port gets eight day rows keyed 1 to 8 and, below, 25 hour rows keyed 1 to 25,
            ' whose other columns keep whatever Add puts in.
            objBRIDailyErrorCountsTable.Add(dbDatabase, "BRIDailyErrorCounts", btBoardId, btPort, iDay)
        Next
        '
        For iHour = 1 To 25
            objBRIHourlyErrorCountsTable.Add(dbDatabase, "BRIHourlyErrorCounts", btBoardId, btPort, iHour)
        Next

        ' Setting these to Nothing only drops the references and affects no rows.
        objBriPortsTable = Nothing
        objBriPortsInfoTable = Nothing
        objISDNPortsTable = Nothing
        objBRIDailyErrorCountsTable = Nothing
        objBRIHourlyErrorCountsTable = Nothing
        objT1CallTypeTable = Nothing
        '
    End Sub
    '*****************************************************************************************
    Private Sub Remove_QueryBriPorts(ByRef dbDatabase As Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
        '=====================================================================
        '=        Local Variables Declaration and Data Initialization        =
        '=====================================================================
        Dim btBoardId As Byte
        '
        Dim btPort As Byte
        '
        Dim objPortsInfoTable As AddGenericTable
        '
        Dim objPortsErrorUpdate As AddGenericTable
        '
        Call Del_GenericTable(dbDatabase, "PortsInfo", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "PortsErrorUpdate", arrTaskData)
        '
        Call RenumberOrdered_GenericTable(dbDatabase, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")

        ' PortsInfo and PortsErrorUpdate go to Del_GenericTable, and RenumberOrdered_GenericTable
        ' runs on sqVbT1ReferenceClockList, before the new PortsInfo and PortsErrorUpdate rows for
        ' this board and port are added below.
        objPortsInfoTable = New AddGenericTable
        objPortsErrorUpdate = New AddGenericTable
        '
        btBoardId = arrTaskData(0, 0)
        ' Board id and port come from row 0, columns 0 and 1, while the whole array is still
        ' passed to every Del_GenericTable call.
        btPort = arrTaskData(0, 1)
        '
        objPortsInfoTable.Add(dbDatabase, "PortsInfo", btBoardId, btPort, Nothing)
        '
        objPortsErrorUpdate.Add(dbDatabase, "PortsErrorUpdate", btBoardId, btPort, Nothing)
        '
        Call Del_GenericTable(dbDatabase, "ISDNPorts", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "BRIPorts", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "BRIPortsInfo", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "BRIDailyErrorCounts", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "BRIHourlyErrorCounts", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "T1CallType", arrTaskData)
        '
        Call Del_GenericTable(dbDatabase, "BRITei", arrTaskData)
        '
        objPortsInfoTable = Nothing
        objPortsErrorUpdate = Nothing
        '
    End Sub
    '
End Class
