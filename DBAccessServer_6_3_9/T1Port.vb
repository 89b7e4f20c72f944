' Applies T1/E1 port configuration changes to a DAO (Access) database, with DoTask choosing the
' task by its id. Adding a port fills in default line, call-type, ISDN and PRI settings from the
' port type and signaling value. Removing a port deletes its rows and recreates blank default
' rows. Changing the port count flips port 1 of a board between paired port types and then adds or
' deletes a second port's rows. Moving swaps a port's configuration rows with those of another
' board and port. All work runs on the caller's Database through string-built SQL, AddGenericTable
' row inserts and Del_GenericTable deletes, and DoTask catches any error raised along the way.
Imports Microsoft.Office.Interop.Access.Dao
''' <summary>
''' Exposes the class to COM under this ProgId, so late-bound callers can create it by name.
''' </summary>
<System.Runtime.InteropServices.ProgId("T1Port_NET.T1Port")>
Public Class T1Port
    ''' <summary>
    ''' Runs one task against dbCurrent and returns 0 on success or the error number on failure. The
    ''' layout of arrTaskData depends on the task: task 34 reads it as a two-dimensional array, and
    ''' the other tasks read it as a flat list.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nBoardType As Short, ByRef arrTaskData As Object) As Integer
        'T1PortTasksServer
        On Error GoTo PROC_ERR

        Select Case lTaskId
            Case 33
                Call Add_QueryT1Ports(dbCurrent, nBoardType, arrTaskData)
            Case 34
                Call Remove_QueryT1Ports(dbCurrent, nBoardType, arrTaskData)
            Case 35
                Call Change_T1_Port_Count(dbCurrent, nBoardType, arrTaskData)
            ' Task 38 passes nBoardType into Move_T1_Port, which reads it as the port type of the
            ' source port, not as a board type.
            Case 38
                Call Move_T1_Port(dbCurrent, nBoardType, arrTaskData)
            Case Else
                ' Raising here jumps to PROC_ERR, so an unknown id returns vbObjectError + 1 and
                ' never reaches the success value below.
                Err.Raise(vbObjectError + 1, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
        End Select

        DoTask = 0
PROC_EXIT:
        Exit Function
PROC_ERR:
        ' Every error raised inside a task routine comes here, so no partial change is rolled
        ' back; statements that already ran stay in the database.
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' Sets defaults for a port whose PortsInfo and T1E1Ports rows must already exist, because
    ''' those tables are only UPDATEd here. arrTaskData holds board id, port id, port type and
    ''' signaling value at indexes 0 to 3.
    ''' </summary>
    Private Sub Add_QueryT1Ports(ByRef dbDatabase As Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
        Dim nBoardID As Byte
        Dim nClockListType As Byte
        Dim nOrder As Byte
        Dim ZeroCodeSuppressionID As Short
        Dim BuildOut As Short
        Dim Encoding As Short
        Dim i As Short
        Dim nNumberType As Byte
        Dim nNumberingPlan As Byte
        Dim SwitchTypeID As Short
        Dim Signaling As Short
        Dim Companding As Byte
        Dim Displayed As Short
        Dim strTmp As String
        Dim nPortType As Short
        Dim nPortID As Byte
        Dim dbRecordset As Recordset
        Dim strSql1 As String
        Dim bAddTable1 As New AddGenericTable
        Dim bAddTable2 As New AddGenericTable
        Dim bAddTable3 As New AddGenericTable
        Dim bAddTable4 As New AddGenericTable

        nBoardID = arrTaskData(0)
        nPortID = arrTaskData(1)
        nPortType = arrTaskData(2)
        Signaling = arrTaskData(3)

        Dim qdf As QueryDef
        Dim rst As Recordset
        ' The stored query takes the clock list type as its single parameter and returns a
        ' MaxOfOrder field.
        qdf = dbDatabase.QueryDefs("QueryT1ReferenceClockListByType")

        ' Tries clock list type 2 first and falls back to type 1 only when type 2 returns no rows;
        ' the type that was used is the one written to the port below.
        nClockListType = 2
        qdf.Parameters(0).Value = nClockListType
        rst = qdf.OpenRecordset(RecordsetTypeEnum.dbOpenForwardOnly)
        If rst.EOF Then
            rst.Close()
            nClockListType = 1
            qdf.Parameters(0).Value = nClockListType
            rst = qdf.OpenRecordset(RecordsetTypeEnum.dbOpenForwardOnly)
        End If
        ' Finally closes the recordset even if reading MaxOfOrder throws. The error still
        ' propagates to DoTask.
        Try
            If Not rst.EOF Then
                nOrder = (rst.Fields("MaxOfOrder").Value)
            Else
                nOrder = 0
            End If
        Finally
            rst.Close()
        End Try

        strSql1 = "UPDATE PortsInfo SET PortsInfo.reference_clock_list_type = " & nClockListType
        strSql1 = strSql1 & " WHERE PortsInfo.board_id = " & nBoardID
        strSql1 = strSql1 & " AND PortsInfo.port = " & nPortID
        dbDatabase.Execute(strSql1)

        ' Appends the port to the end of the chosen clock list. For example, if MaxOfOrder is 4,
        ' the port gets order 5; if neither list type has rows, nOrder is 0 and the port gets
        ' order 1.
        strSql1 = "UPDATE PortsInfo SET PortsInfo.Order = " & nOrder + 1
        strSql1 = strSql1 & " WHERE PortsInfo.board_id = " & nBoardID
        strSql1 = strSql1 & " AND PortsInfo.port = " & nPortID
        dbDatabase.Execute(strSql1)

        ' Port types 1043 and 1012 keep their existing framing and zero code suppression. A type
        ' not listed in the Select leaves both variables at 0, and 0 is what gets written.
        If nPortType <> 1043 And nPortType <> 1012 Then
            Select Case nPortType
                Case 1014, 1045
                    ZeroCodeSuppressionID = 2
                    BuildOut = 1
                Case 1015, 1046
                    ZeroCodeSuppressionID = 3
                    BuildOut = 3
                Case 1013, 1044
                    ZeroCodeSuppressionID = 3
                    BuildOut = 2
            End Select

            ' framing_type_id takes the BuildOut value. For example, type 1044 writes framing 2
            ' and zero code suppression 3.
            strSql1 = "UPDATE T1E1Ports SET T1E1Ports.framing_type_id = " & BuildOut
            strSql1 = strSql1 & " WHERE T1E1Ports.board_id = " & nBoardID
            strSql1 = strSql1 & " AND T1E1Ports.port = " & nPortID
            dbDatabase.Execute(strSql1)

            strSql1 = "UPDATE T1E1Ports SET T1E1Ports.zero_code_suppression_id = " & ZeroCodeSuppressionID
            strSql1 = strSql1 & " WHERE T1E1Ports.board_id = " & nBoardID
            strSql1 = strSql1 & " AND T1E1Ports.port = " & nPortID
            dbDatabase.Execute(strSql1)
        End If

        If nPortType = 1043 Or nPortType = 1012 Or nPortType = 1045 Or nPortType = 1014 Then
            strSql1 = "UPDATE T1E1Ports SET T1E1Ports.line_impedance_id = 0"
            strSql1 = strSql1 & " WHERE T1E1Ports.board_id = " & nBoardID
            strSql1 = strSql1 & " AND T1E1Ports.port = " & nPortID
            dbDatabase.Execute(strSql1)
        End If

        If nPortType = 1044 Or nPortType = 1013 Then
            strSql1 = "UPDATE T1E1Ports SET T1E1Ports.crc_processing = 0"
            strSql1 = strSql1 & " WHERE T1E1Ports.board_id = " & nBoardID
            strSql1 = strSql1 & " AND T1E1Ports.port = " & nPortID
            dbDatabase.Execute(strSql1)
        End If

        ' The companding value comes from the first row of Flags. If Flags is empty,
        ' remote_companding_type is left as it is.
        If nPortType = 1012 Or nPortType = 1013 Or nPortType = 1014 Or nPortType = 1015 Then
            strSql1 = "SELECT * FROM Flags"
            dbRecordset = dbDatabase.OpenRecordset(strSql1)
            If Not dbRecordset.EOF Then
                Companding = dbRecordset.Fields("companding_type_id").Value
                strSql1 = "UPDATE T1E1Ports SET T1E1Ports.remote_companding_type = " & Companding
                strSql1 = strSql1 & " WHERE T1E1Ports.board_id = " & nBoardID
                strSql1 = strSql1 & " AND T1E1Ports.port = " & nPortID
                dbDatabase.Execute(strSql1)

            End If
            dbRecordset.Close() : dbRecordset = Nothing
        End If


        ' Only these four port types get line_build_out_id 0, the eleven call-type rows, and
        ' ISDNPorts and PRIPorts rows.
        If nPortType = 1045 Or nPortType = 1046 Or nPortType = 1014 Or nPortType = 1015 Then
            strSql1 = "UPDATE T1E1Ports SET T1E1Ports.line_build_out_id = 0"
            strSql1 = strSql1 & " WHERE T1E1Ports.board_id = " & nBoardID
            strSql1 = strSql1 & " AND T1E1Ports.port = " & nPortID
            dbDatabase.Execute(strSql1)

            ' Creates call types 1 to 11 and sets each one's number_plan and number_type from the
            ' Select. For example, i = 3 writes 0 and 0, and i = 9 writes 1 and 1.
            For i = 1 To 11
                bAddTable1.Add(dbDatabase, "T1CallType", nBoardID, nPortID, i)
                Select Case i
                    Case 1
                        ' standard phone - total (all 23)
                        Displayed = 1
                        Encoding = 4
                    Case 2, 5, 6, 7, 8, 11
                        Displayed = 1
                        Encoding = 2
                    Case 3, 4
                        Displayed = 0
                        Encoding = 0
                    Case 9, 10
                        Displayed = 1
                        Encoding = 1
                End Select

                strSql1 = "UPDATE T1CallType SET T1CallType.number_plan = " & Displayed
                strSql1 = strSql1 & ", [number_type] = " & Encoding
                strSql1 = strSql1 & " WHERE T1CallType.board_id = " & nBoardID
                strSql1 = strSql1 & " AND T1CallType.port = " & nPortID
                strSql1 = strSql1 & " AND T1CallType.call_type_id = " & i
                dbDatabase.Execute(strSql1)

            Next
            bAddTable2.Add(dbDatabase, "ISDNPorts", nBoardID, nPortID, Nothing)

            ' Types 1045 and 1014 get a switch type from this branch, and 1046 and 1015 get one
            ' from the Else branch. In both branches signaling value 2 picks the first option, so
            ' 1046 or 1015 with signaling 2 gets switch type 0.
            If nPortType = 1045 Or nPortType = 1014 Then
                If Signaling = 2 Then
                    SwitchTypeID = 25 ' AT&T National (Standard)
                Else
                    SwitchTypeID = 20 ' NI-2 Files. National ISDN-2s (BAF)
                End If
            Else
                If Signaling = 2 Then
                    SwitchTypeID = 0
                Else
                    SwitchTypeID = 34 ' // DMS-100 (Standard BAF)
                End If
            End If

            ' The WHERE fragment begins without a leading space, so the trailing space in the
            ' first fragment keeps it apart from the value.
            strSql1 = "UPDATE ISDNPorts SET ISDNPorts.switch_type_id = " & SwitchTypeID & " "
            strSql1 = strSql1 & "WHERE ISDNPorts.board_id = " & nBoardID
            strSql1 = strSql1 & "AND ISDNPorts.port = " & nPortID
            dbDatabase.Execute(strSql1)

            ' With the switch types chosen above, 20 and 34 give True, while 25 and 0 fall through
            ' with the default False. The trailing space separates the keyword from the WHERE that
            ' follows.
            strTmp = "False "
            Select Case SwitchTypeID
                Case 2, 12, 13, 20, 21, 26, 34
                    strTmp = "True "
                Case 5, 8, 14, 23, 55, 56
                    strTmp = "False "
            End Select

            strSql1 = "UPDATE ISDNPorts SET ISDNPorts.calling_name_propagation_method = " & strTmp
            strSql1 = strSql1 & "WHERE ISDNPorts.board_id = " & nBoardID
            strSql1 = strSql1 & "AND ISDNPorts.port = " & nPortID
            dbDatabase.Execute(strSql1)

            ' The defaults are number type 2 and numbering plan 1; signaling values 1, 2, 5 and 8
            ' zero both.
            nNumberType = 2
            nNumberingPlan = 1
            If Signaling = 1 Or Signaling = 5 Or Signaling = 8 Or Signaling = 2 Then
                nNumberType = 0
                nNumberingPlan = 0
            End If
            strSql1 = "UPDATE ISDNPorts SET ISDNPorts.calling_party_number_type = " & nNumberType
            strSql1 = strSql1 & " WHERE ISDNPorts.board_id = " & nBoardID
            strSql1 = strSql1 & " AND ISDNPorts.port = " & nPortID
            dbDatabase.Execute(strSql1)

            strSql1 = "UPDATE ISDNPorts SET ISDNPorts.calling_party_numbering_plan = " & nNumberingPlan
            strSql1 = strSql1 & " WHERE ISDNPorts.board_id = " & nBoardID
            strSql1 = strSql1 & " AND ISDNPorts.port = " & nPortID
            dbDatabase.Execute(strSql1)

            ' The disconnect T305 timer is 15 by default and 30 for signaling value 2.
            Dim t305 As Short
            t305 = 15
            If Signaling = 2 Then t305 = 30
            strSql1 = "UPDATE ISDNPorts SET ISDNPorts.disconnect_T305_timer = " & t305
            strSql1 = strSql1 & " WHERE ISDNPorts.board_id = " & nBoardID
            strSql1 = strSql1 & " AND ISDNPorts.port = " & nPortID
            dbDatabase.Execute(strSql1)

            ' The PRIPorts row is created after all the ISDNPorts updates; only the send_restarts
            ' update below depends on it.
            bAddTable3.Add(dbDatabase, "PRIPorts", nBoardID, nPortID, Nothing)

            ' For types 1046 and 1015 only: signaling 1, 5 or 8 turns off restarts, and signaling
            ' 1 or 5 also marks progress tones as provided by the CO.
            If nPortType = 1046 Or nPortType = 1015 Then
                If Signaling = 8 Or Signaling = 1 Or Signaling = 5 Then
                    strSql1 = "UPDATE PRIPorts SET PRIPorts.send_restarts = false "
                    strSql1 = strSql1 & "WHERE PRIPorts.board_id = " & nBoardID
                    strSql1 = strSql1 & "AND PRIPorts.port = " & nPortID
                    dbDatabase.Execute(strSql1)

                End If
                If Signaling = 1 Or Signaling = 5 Then
                    strSql1 = "UPDATE ISDNPorts SET ISDNPorts.co_provides_progress_tones = True "
                    strSql1 = strSql1 & "WHERE ISDNPorts.board_id = " & nBoardID
                    strSql1 = strSql1 & "AND ISDNPorts.port = " & nPortID
                    dbDatabase.Execute(strSql1)
                End If
            End If
        End If

        ' The E1MfcR2 row is added per board, with no port, for port types 1044 and 1013.
        If nPortType = 1044 Or nPortType = 1013 Then
            bAddTable4.Add(dbDatabase, "E1MfcR2", nBoardID, Nothing, Nothing)
        End If

        ' Releasing the helper objects only drops the references; the rows they inserted stay in
        ' the database.
        bAddTable1 = Nothing
        bAddTable2 = Nothing
        bAddTable3 = Nothing
        bAddTable4 = Nothing
    End Sub

    ''' <summary>
    ''' Resets a port rather than deleting it outright. Its rows are deleted from five tables and
    ''' recreated as default rows, and its ISDN, call-type and PRI rows are deleted without being
    ''' recreated.
    ''' </summary>
    Private Sub Remove_QueryT1Ports(ByRef dbDatabase As Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
        Dim j As Short
        Dim nBoardID As Byte
        Dim nPortID As Byte

        Del_GenericTable(dbDatabase, "PortsErrorUpdate", arrTaskData)
        Del_GenericTable(dbDatabase, "PortsInfo", arrTaskData)
        Del_GenericTable(dbDatabase, "T1DailyErrorCounts", arrTaskData)
        Del_GenericTable(dbDatabase, "T1HourlyErrorCounts", arrTaskData)
        Del_GenericTable(dbDatabase, "T1E1Ports", arrTaskData)
        ' The clock list order is renumbered right after PortsInfo rows are deleted, so the
        ' remaining entries close the gap left by this port.
        RenumberOrdered_GenericTable(dbDatabase, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")
        Dim bAddTable1 As New AddGenericTable
        Dim bAddTable2 As New AddGenericTable
        Dim bAddTable3 As New AddGenericTable
        Dim bAddTable4 As New AddGenericTable
        Dim bAddTable5 As New AddGenericTable
        ' This task expects a two-dimensional array, with board id at (0, 0) and port id at (0,
        ' 1), the same layout Del_GenericTable is handed.
        nBoardID = arrTaskData(0, 0)
        nPortID = arrTaskData(0, 1)
        ' The recreated rows match the set Add_AdditionalT1Port creates (8 daily and 25 hourly
        ' error-count rows), without the PortFolders row.
        bAddTable1.Add(dbDatabase, "PortsInfo", nBoardID, nPortID, Nothing)
        bAddTable2.Add(dbDatabase, "PortsErrorUpdate", nBoardID, nPortID, Nothing)
        bAddTable3.Add(dbDatabase, "T1E1Ports", nBoardID, nPortID, Nothing)
        For j = 1 To 8
            bAddTable4.Add(dbDatabase, "T1DailyErrorCounts", nBoardID, nPortID, j)
        Next
        For j = 1 To 25
            bAddTable5.Add(dbDatabase, "T1HourlyErrorCounts", nBoardID, nPortID, j)
        Next

        Del_GenericTable(dbDatabase, "ISDNPorts", arrTaskData)
        Del_GenericTable(dbDatabase, "T1CallType", arrTaskData)
        Del_GenericTable(dbDatabase, "PRIPorts", arrTaskData)

        bAddTable1 = Nothing
        bAddTable2 = Nothing
        bAddTable3 = Nothing
        bAddTable4 = Nothing
        bAddTable5 = Nothing

    End Sub

    ''' <summary>
    ''' arrTaskData holds a nonzero/zero flag at index 0, then board id and port id. The loop edits
    ''' only port 1 of the board; nPortID is used only by the add or remove step at the end.
    ''' </summary>
    Private Sub Change_T1_Port_Count(ByRef dbDatabase As Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
        Dim bPri As Boolean
        Dim nBoardID As Byte
        Dim nPortID As Byte

        Dim rstPorts As Recordset
        Dim nPortEnum As Byte
        Dim nTempBoardID As Byte
        Dim nTempPortID As Byte
        Dim nTempPortEnum As Byte

        ' Any nonzero value selects the add branch. CByte fails on values outside 0 to 255, and
        ' that error goes to DoTask.
        bPri = CByte(arrTaskData(0)) <> 0
        nBoardID = arrTaskData(1)
        nPortID = arrTaskData(2)
        nPortEnum = 1

        rstPorts = dbDatabase.OpenRecordset("PortFolders")

        ' Edit and Update run on every PortFolders row. Rows that do not match are written back
        ' unchanged.
        Do While Not rstPorts.EOF

            rstPorts.Edit()
            nTempBoardID = rstPorts.Fields("board_id").Value
            nTempPortID = rstPorts.Fields("port").Value

            ' nPortEnum is fixed at 1 and never changes, so only the row whose port is 1 on the
            ' given board matches.
            If (nTempBoardID = nBoardID) And (nTempPortID = nPortEnum) Then
                nTempPortEnum = rstPorts.Fields("port_enum").Value

                ' Swaps each type with its paired type and sets the port_enum that goes with the
                ' new type. For example, 1045 becomes 1014 with enum 10, and 1014 becomes 1045
                ' with enum 6. Any other type is left unchanged.
                Select Case CShort(rstPorts.Fields("port_type_id").Value)
                    Case 1045
                        rstPorts.Fields("port_type_id").Value = 1014S
                        rstPorts.Fields("port_enum").Value = 10S
                    Case 1014
                        rstPorts.Fields("port_type_id").Value = 1045S
                        rstPorts.Fields("port_enum").Value = 6S
                    Case 1046
                        rstPorts.Fields("port_type_id").Value = 1015S
                        rstPorts.Fields("port_enum").Value = 11S
                    Case 1015
                        rstPorts.Fields("port_type_id").Value = 1046S
                        rstPorts.Fields("port_enum").Value = 7S
                    Case 1043
                        rstPorts.Fields("port_type_id").Value = 1012S
                        rstPorts.Fields("port_enum").Value = 8S
                    Case 1012
                        rstPorts.Fields("port_type_id").Value = 1043S
                        rstPorts.Fields("port_enum").Value = 2S
                End Select

            End If

            rstPorts.Update(UpdateTypeEnum.dbUpdateRegular, False)
            rstPorts.MoveNext()

        Loop
        rstPorts.Close()
        rstPorts = Nothing

        ' The ElseIf covers exactly the remaining case, so each call either adds or removes the
        ' second port's rows.
        If bPri Then
            Add_AdditionalT1Port(dbDatabase, nBoardID, nPortID)
        ElseIf Not bPri Then
            Remove_AdditionalT1Port(dbDatabase, nBoardID, nPortID)
        End If

    End Sub

    ''' <summary>
    ''' Creates the full default row set for a port, including its PortFolders row: one row each in
    ''' four tables, plus 8 daily and 25 hourly error-count rows.
    ''' </summary>
    Private Sub Add_AdditionalT1Port(ByRef dbDatabase As Database, ByRef yBoardID As Byte, ByRef yPortID As Byte)
        Dim j As Short
        Dim bAddTable1 As New AddGenericTable
        Dim bAddTable2 As New AddGenericTable
        Dim bAddTable3 As New AddGenericTable
        Dim bAddTable4 As New AddGenericTable
        Dim bAddTable5 As New AddGenericTable
        Dim bAddTable6 As New AddGenericTable

        bAddTable1.Add(dbDatabase, "PortFolders", yBoardID, yPortID, Nothing)
        bAddTable2.Add(dbDatabase, "PortsErrorUpdate", yBoardID, yPortID, Nothing)
        bAddTable3.Add(dbDatabase, "PortsInfo", yBoardID, yPortID, Nothing)
        bAddTable4.Add(dbDatabase, "T1E1Ports", yBoardID, yPortID, Nothing)

        For j = 1 To 8
            bAddTable5.Add(dbDatabase, "T1DailyErrorCounts", yBoardID, yPortID, j)
        Next
        For j = 1 To 25
            bAddTable6.Add(dbDatabase, "T1HourlyErrorCounts", yBoardID, yPortID, j)
        Next

        bAddTable1 = Nothing
        bAddTable2 = Nothing
        bAddTable3 = Nothing
        bAddTable4 = Nothing
        bAddTable5 = Nothing
        bAddTable6 = Nothing
    End Sub

    ''' <summary>
    ''' Deletes every row this class creates for a port, across nine tables, then closes the gap in
    ''' the reference clock list order.
    ''' </summary>
    Private Sub Remove_AdditionalT1Port(ByRef dbDatabase As Database, ByRef yBoardID As Byte, ByRef yPortID As Byte)
        Dim anPortArray As Object(,)
        ' Builds a single-row two-dimensional array in the same layout Remove_QueryT1Ports
        ' receives, so Del_GenericTable gets its expected input.
        anPortArray = New Object(0, 1) {}

        anPortArray(0, 0) = yBoardID
        anPortArray(0, 1) = yPortID

        Del_GenericTable(dbDatabase, "PortsErrorUpdate", anPortArray)
        Del_GenericTable(dbDatabase, "PRIPorts", anPortArray)
        Del_GenericTable(dbDatabase, "PortsInfo", anPortArray)
        Del_GenericTable(dbDatabase, "T1DailyErrorCounts", anPortArray)
        Del_GenericTable(dbDatabase, "T1HourlyErrorCounts", anPortArray)
        Del_GenericTable(dbDatabase, "T1E1Ports", anPortArray)
        Del_GenericTable(dbDatabase, "PortFolders", anPortArray)
        Del_GenericTable(dbDatabase, "ISDNPorts", anPortArray)
        Del_GenericTable(dbDatabase, "T1CallType", anPortArray)
        RenumberOrdered_GenericTable(dbDatabase, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")
    End Sub

    ''' <summary>
    ''' arrTaskData holds source board, source port, requested port type, destination board and
    ''' destination port. The requested type is read but not used; the destination type is derived
    ''' from the source type and the destination board's type instead.
    ''' </summary>
    Private Sub Move_T1_Port(ByRef dbDatabase As Database, ByRef nSourcePortType As Short, ByRef arrTaskData As Object)
        Dim nSourceBoardID As Byte
        Dim nSourcePort As Byte
        Dim nDestBoardType As Short
        Dim nDestBoardID As Byte
        Dim nDestPort As Byte
        Dim nRequestedPortType As Short
        Dim nDestPortType As Short
        Dim nPortType As Short
        Dim nPortEnum As Short
        Dim strSql As String
        Dim rst As Recordset
        Dim bPri As Boolean

        nSourceBoardID = arrTaskData(0)
        nSourcePort = arrTaskData(1)
        nRequestedPortType = arrTaskData(2)
        nDestBoardID = arrTaskData(3)
        nDestPort = arrTaskData(4)

        ' If the destination board does not exist, nDestBoardType stays 0 and the move follows the
        ' non-1006 branch.
        strSql = "SELECT Boards.board_id, Boards.slot_number, Boards.type_id "
        strSql = strSql & "From Boards WHERE Boards.board_id = " & nDestBoardID
        rst = dbDatabase.OpenRecordset(strSql)

        If Not rst.EOF Then
            nDestBoardType = rst.Fields("type_id").Value
        End If
        rst.Close() : rst = Nothing

        ' The source folder is reset to this type with port_enum 0 further down.
        nPortType = 591 '// T1
        bPri = False
        ' Source types 1043 to 1046 stay unchanged on a type 1006 board and are mapped to their
        ' paired type on any other board. The Else branch does the reverse for the paired types.
        ' bPri is set only for the two types in each pair that carry ISDN/PRI rows.
        If nSourcePortType >= 1043 And nSourcePortType <= 1046 Then
            If nDestBoardType = 1006 Then
                nDestPortType = nSourcePortType
                Select Case nSourcePortType
                    Case 1045
                        nPortEnum = 6
                        bPri = True
                    Case 1046
                        nPortEnum = 7
                        bPri = True
                    Case 1043
                        nPortEnum = 2
                End Select
            Else

                ' Example: source type 1045 moved to a board that is not type 1006 becomes 1014
                ' with enum 10, and bPri is set.
                Select Case nSourcePortType
                    Case 1045
                        nDestPortType = 1014
                        nPortEnum = 10
                        bPri = True
                    Case 1046
                        nDestPortType = 1015
                        nPortEnum = 11
                        bPri = True
                    Case 1043
                        nDestPortType = 1012
                        nPortEnum = 8
                End Select
            End If
        Else
            ' //12, 1013, 1014, 1015.
            If nDestBoardType = 1006 Then
                Select Case nSourcePortType
                    Case 1014
                        nDestPortType = 1045
                        nPortEnum = 6
                        bPri = True
                    Case 1015
                        nDestPortType = 1046
                        nPortEnum = 7
                        bPri = True
                    Case 1012
                        nDestPortType = 1043
                        nPortEnum = 2
                End Select
            Else
                nDestPortType = nSourcePortType
                Select Case nSourcePortType
                    Case 1014
                        nPortEnum = 10
                        bPri = True
                    Case 1015
                        nPortEnum = 11
                        bPri = True
                    Case 1012
                        nPortEnum = 8
                End Select

            End If
        End If

        ' Clears the source folder first and then labels the destination folder; the folder rows
        ' themselves stay at their own board and port.
        strSql = "UPDATE PortFolders SET PortFolders.port_type_id = " & nPortType & " "
        strSql = strSql & "WHERE PortFolders.board_id = " & nSourceBoardID
        strSql = strSql & "AND PortFolders.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE PortFolders SET PortFolders.port_enum = " & 0 & " "
        strSql = strSql & "WHERE PortFolders.board_id = " & nSourceBoardID & " "
        strSql = strSql & "AND PortFolders.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        ' The destination folder gets the type and enum derived above.
        strSql = "UPDATE PortFolders SET PortFolders.port_type_id = " & nDestPortType & " "
        strSql = strSql & "WHERE PortFolders.board_id = " & nDestBoardID & " "
        strSql = strSql & "AND PortFolders.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE PortFolders SET PortFolders.port_enum = " & nPortEnum & " "
        strSql = strSql & "WHERE PortFolders.board_id = " & nDestBoardID & " "
        strSql = strSql & "AND PortFolders.port = " & nDestPort
        dbDatabase.Execute(strSql)


        'T1E1Ports
        strSql = "UPDATE T1E1Ports SET T1E1Ports.board_id = " & 0 & ", T1E1Ports.port = " & 0
        strSql = strSql & " WHERE T1E1Ports.board_id = " & nSourceBoardID
        strSql = strSql & " AND T1E1Ports.port = " & nSourcePort
        ' First of three statements that swap the two ports' rows: source rows are parked at board
        ' 0 port 0, destination rows are moved to the source, then the parked rows go to the
        ' destination. For example, source (2,3) and destination (5,1) give (2,3)→(0,0),
        ' (5,1)→(2,3), (0,0)→(5,1). This relies on no real rows already sitting at 0/0, since the
        ' last step would move those too.
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1E1Ports SET T1E1Ports.board_id = " & nSourceBoardID & ", T1E1Ports.port = " & nSourcePort
        strSql = strSql & " WHERE T1E1Ports.board_id = " & nDestBoardID
        strSql = strSql & " AND T1E1Ports.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1E1Ports SET T1E1Ports.board_id = " & nDestBoardID & ", T1E1Ports.port = " & nDestPort
        strSql = strSql & " WHERE T1E1Ports.board_id = " & 0
        strSql = strSql & " AND T1E1Ports.port = " & 0
        dbDatabase.Execute(strSql)


        'T1DailyErrorCounts
        strSql = "UPDATE T1DailyErrorCounts SET T1DailyErrorCounts.board_id = " & 0 & ", T1DailyErrorCounts.port = " & 0
        strSql = strSql & " WHERE T1DailyErrorCounts.board_id = " & nSourceBoardID
        strSql = strSql & " AND T1DailyErrorCounts.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1DailyErrorCounts SET T1DailyErrorCounts.board_id = " & nSourceBoardID & ", T1DailyErrorCounts.port = " & nSourcePort
        strSql = strSql & " WHERE T1DailyErrorCounts.board_id = " & nDestBoardID
        strSql = strSql & " AND T1DailyErrorCounts.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1DailyErrorCounts SET T1DailyErrorCounts.board_id = " & nDestBoardID & ", T1DailyErrorCounts.port = " & nDestPort
        strSql = strSql & " WHERE T1DailyErrorCounts.board_id = " & 0
        strSql = strSql & " AND T1DailyErrorCounts.port = " & 0
        dbDatabase.Execute(strSql)

        'T1HourlyErrorCounts
        strSql = "UPDATE T1HourlyErrorCounts SET T1HourlyErrorCounts.board_id = " & 0 & ", T1HourlyErrorCounts.port = " & 0
        strSql = strSql & " WHERE T1HourlyErrorCounts.board_id = " & nSourceBoardID
        strSql = strSql & " AND T1HourlyErrorCounts.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1HourlyErrorCounts SET T1HourlyErrorCounts.board_id = " & nSourceBoardID & ", T1HourlyErrorCounts.port = " & nSourcePort
        strSql = strSql & " WHERE T1HourlyErrorCounts.board_id = " & nDestBoardID
        strSql = strSql & " AND T1HourlyErrorCounts.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1HourlyErrorCounts SET T1HourlyErrorCounts.board_id = " & nDestBoardID & ", T1HourlyErrorCounts.port = " & nDestPort
        strSql = strSql & " WHERE T1HourlyErrorCounts.board_id = " & 0
        strSql = strSql & " AND T1HourlyErrorCounts.port = " & 0
        dbDatabase.Execute(strSql)

        'PortsInfo
        strSql = "UPDATE PortsInfo SET PortsInfo.board_id = " & 0 & ", PortsInfo.port = " & 0
        strSql = strSql & " WHERE PortsInfo.board_id = " & nSourceBoardID
        strSql = strSql & " AND PortsInfo.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE PortsInfo SET PortsInfo.board_id = " & nSourceBoardID & ", PortsInfo.port = " & nSourcePort
        strSql = strSql & " WHERE PortsInfo.board_id = " & nDestBoardID
        strSql = strSql & " AND PortsInfo.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE PortsInfo SET PortsInfo.board_id = " & nDestBoardID & ", PortsInfo.port = " & nDestPort
        strSql = strSql & " WHERE PortsInfo.board_id = " & 0
        strSql = strSql & " AND PortsInfo.port = " & 0
        dbDatabase.Execute(strSql)

        'PortsErrorUpdate
        strSql = "UPDATE PortsErrorUpdate SET PortsErrorUpdate.board_id = " & 0 & ", PortsErrorUpdate.port = " & 0
        strSql = strSql & " WHERE PortsErrorUpdate.board_id = " & nSourceBoardID
        strSql = strSql & " AND PortsErrorUpdate.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE PortsErrorUpdate SET PortsErrorUpdate.board_id = " & nSourceBoardID & ", PortsErrorUpdate.port = " & nSourcePort
        strSql = strSql & " WHERE PortsErrorUpdate.board_id = " & nDestBoardID
        strSql = strSql & " AND PortsErrorUpdate.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE PortsErrorUpdate SET PortsErrorUpdate.board_id = " & nDestBoardID & ", PortsErrorUpdate.port = " & nDestPort
        strSql = strSql & " WHERE PortsErrorUpdate.board_id = " & 0
        strSql = strSql & " AND PortsErrorUpdate.port = " & 0
        dbDatabase.Execute(strSql)

        'NodeTrunkGroups
        strSql = "UPDATE NodeTrunkGroups SET NodeTrunkGroups.board_id = " & 0 & ", NodeTrunkGroups.port = " & 0
        strSql = strSql & " WHERE NodeTrunkGroups.board_id = " & nSourceBoardID
        strSql = strSql & " AND NodeTrunkGroups.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE NodeTrunkGroups SET NodeTrunkGroups.board_id = " & nSourceBoardID & ", NodeTrunkGroups.port = " & nSourcePort
        strSql = strSql & " WHERE NodeTrunkGroups.board_id = " & nDestBoardID
        strSql = strSql & " AND NodeTrunkGroups.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE NodeTrunkGroups SET NodeTrunkGroups.board_id = " & nDestBoardID & ", NodeTrunkGroups.port = " & nDestPort
        strSql = strSql & " WHERE NodeTrunkGroups.board_id = " & 0
        strSql = strSql & " AND NodeTrunkGroups.port = " & 0
        dbDatabase.Execute(strSql)

        ' Call-type rows are swapped through 0/0 too, so a destination port's call types end up on
        ' the source.
        strSql = "UPDATE T1CallType SET T1CallType.board_id = " & 0 & ", T1CallType.port = " & 0
        strSql = strSql & " WHERE T1CallType.board_id = " & nSourceBoardID
        strSql = strSql & " AND T1CallType.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1CallType SET T1CallType.board_id = " & nSourceBoardID & ", T1CallType.port = " & nSourcePort
        strSql = strSql & " WHERE T1CallType.board_id = " & nDestBoardID
        strSql = strSql & " AND T1CallType.port = " & nDestPort
        dbDatabase.Execute(strSql)

        strSql = "UPDATE T1CallType SET T1CallType.board_id = " & nDestBoardID & ", T1CallType.port = " & nDestPort
        strSql = strSql & " WHERE T1CallType.board_id = " & 0
        strSql = strSql & " AND T1CallType.port = " & 0
        dbDatabase.Execute(strSql)

        ' PhysicalDevices rows are moved from source to destination only, not swapped, so any
        ' devices already on the destination stay there alongside them.
        strSql = "UPDATE PhysicalDevices SET PhysicalDevices.board_id = " & nDestBoardID & ", PhysicalDevices.port = " & nDestPort
        strSql = strSql & " WHERE PhysicalDevices.board_id = " & nSourceBoardID
        strSql = strSql & " AND PhysicalDevices.port = " & nSourcePort
        dbDatabase.Execute(strSql)

        ' ISDNPorts and PRIPorts rows move one way, and only when the source type is one that
        ' carries them; otherwise they stay at the source.
        If bPri Then
            strSql = "UPDATE ISDNPorts SET ISDNPorts.board_id = " & nDestBoardID & ", ISDNPorts.port = " & nDestPort
            strSql = strSql & " WHERE ISDNPorts.board_id = " & nSourceBoardID
            strSql = strSql & " AND ISDNPorts.port = " & nSourcePort
            dbDatabase.Execute(strSql)

            strSql = "UPDATE PRIPorts SET PRIPorts.board_id = " & nDestBoardID & ", PRIPorts.port = " & nDestPort
            strSql = strSql & " WHERE PRIPorts.board_id = " & nSourceBoardID
            strSql = strSql & " AND PRIPorts.port = " & nSourcePort
            dbDatabase.Execute(strSql)
        End If
    End Sub
End Class
