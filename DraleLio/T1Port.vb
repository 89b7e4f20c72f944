' Writes default settings for one T1/E1 port into an Access database through DAO. DoTask sends
' task 33 to Add_QueryT1Ports. That routine reads a reference clock list type and the next Order
' value from a saved query. It then issues UPDATE statements keyed on board_id and port against
' PortsInfo, T1E1Ports, T1CallType, ISDNPorts and PRIPorts, choosing each value by port type and
' country code. Rows in the related tables are requested through AddGenericTable before they are
' updated, and any error raised in the routine is handled in DoTask.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class T1Port

    ''' <summary>
    ''' Returns 0 when the task completes, and also when lTaskId is anything other than 33, which
    ''' does nothing. Errors raised in Add_QueryT1Ports are caught here by On Error, so the caller
    ''' gets a nonzero Err.Number instead of an exception, after the message box has been shown.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef nBoardType As Short, ByRef nBoardID As Short, ByRef nPortID As Short, ByRef nPortType As Short, ByRef intCountry As Short) As Integer
        On Error GoTo ErrHandler


        Select Case lTaskId
            Case 33
                Call Add_QueryT1Ports(dbCurrent, nBoardType, nBoardID, nPortID, nPortType, intCountry)
        End Select

        DoTask = 0
ExitHandler:
        Exit Function
ErrHandler:
        Common.ErrorMessageBox()
        DoTask = Err.Number
        Resume ExitHandler

    End Function

    ''' <summary>
    ''' Every UPDATE is limited to nBoardID and nPortID, and nBoardType is never read. A port type
    ''' outside the lists below still gets the PortsInfo updates, and it gets 0 for both framing and
    ''' zero code suppression, because both variables keep their default of 0.
    ''' </summary>
    Private Sub Add_QueryT1Ports(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nBoardType As Short, ByRef nBoardID As Short, ByRef nPortID As Short, ByRef nPortType As Short, ByRef intCountry As Short)

        Dim strSQL As String
        Dim nSwitchType As Short
        Dim sod As String
        Dim nLineType As Short
        Dim objAddGenericTableISDN As AddGenericTable = New AddGenericTable()
        Dim objAddGenericTablePRI As AddGenericTable = New AddGenericTable()
        Dim objAddGenericTableT1CallType As AddGenericTable = New AddGenericTable()
        Dim objAddGenericTableE1MfcR2 As AddGenericTable = New AddGenericTable()
        Dim nMaxRTPIndex As Byte
        Dim nRefClockListType As Byte
        Dim nDateFormat As Byte
        Dim nCallerMimic As Byte

        Dim nCallType As Short

        Dim rstT1 As Microsoft.Office.Interop.Access.Dao.Recordset

        Dim nUseStatus As Short
        Dim nNumberPlan As Short
        Dim nNumberType As Short

        Dim nCompandingType As Byte

        Dim qdfBoardPort As Microsoft.Office.Interop.Access.Dao.QueryDef = dbDatabase.QueryDefs("QueryT1ReferenceClockListByType")

        ' Type 2 is tried first. If the query returns no row for it, the recordset is reopened
        ' with type 1. The type used last is the one stored in PortsInfo, even when type 1 also
        ' returns nothing.
        nRefClockListType = 2
        qdfBoardPort.Parameters(0).Value = nRefClockListType

        Dim rstBoardPort As Microsoft.Office.Interop.Access.Dao.Recordset = qdfBoardPort.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        If rstBoardPort.EOF = True Then
            rstBoardPort.Close()
            nRefClockListType = 1
            qdfBoardPort.Parameters(0).Value = nRefClockListType
            rstBoardPort = qdfBoardPort.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        End If
        ' The Finally closes the recordset even when CByte fails, for example on a Null MaxOfOrder
        ' or a value above 255; that error then reaches DoTask's handler.
        Try
            If rstBoardPort.EOF = False Then
                nMaxRTPIndex = CByte(rstBoardPort.Fields("MaxOfOrder").Value)
            Else
                nMaxRTPIndex = 0
            End If
        Finally
            rstBoardPort.Close()
        End Try

        strSQL = "UPDATE PortsInfo SET PortsInfo.reference_clock_list_type = " & nRefClockListType
        strSQL = strSQL & " WHERE PortsInfo.board_id = " & nBoardID
        strSQL = strSQL & " AND PortsInfo.port = " & nPortID
        Call dbDatabase.Execute(strSQL)

        ' The port is placed after the highest existing Order: a maximum of 4 gives 5, and an
        ' empty result gives 1. The sum is an Integer, so a maximum of 255 gives 256 without
        ' overflowing the Byte.
        strSQL = "UPDATE PortsInfo SET PortsInfo.Order = " & nMaxRTPIndex + 1
        strSQL = strSQL & " WHERE PortsInfo.board_id = " & nBoardID
        strSQL = strSQL & " AND PortsInfo.port = " & nPortID
        Call dbDatabase.Execute(strSQL)

        ' Port types 1043 and 1012 skip the framing and zero code suppression updates. As an
        ' example, 1015 or 1046 writes 3 to both columns.
        Select Case nPortType
            Case 1043, 1012
            Case Else

                Select Case nPortType
                    Case 1014, 1045
                        nSwitchType = 2
                        nLineType = 1
                    Case 1015, 1046
                        nSwitchType = 3
                        nLineType = 3
                    Case 1013, 1044
                        nSwitchType = 3
                        nLineType = 2
                End Select

                strSQL = "UPDATE T1E1Ports SET T1E1Ports.framing_type_id = " & nLineType
                strSQL = strSQL & " WHERE T1E1Ports.board_id = " & nBoardID
                strSQL = strSQL & " AND T1E1Ports.port = " & nPortID
                Call dbDatabase.Execute(strSQL)

                strSQL = "UPDATE T1E1Ports SET T1E1Ports.zero_code_suppression_id = " & nSwitchType
                strSQL = strSQL & " WHERE T1E1Ports.board_id = " & nBoardID
                strSQL = strSQL & " AND T1E1Ports.port = " & nPortID
                Call dbDatabase.Execute(strSQL)

        End Select
        ' line_impedance_id is zeroed only for 1012, 1014, 1043 and 1045, and crc_processing below
        ' only for 1013 and 1044.
        If nPortType = 1043 Or nPortType = 1012 Or nPortType = 1045 Or nPortType = 1014 Then

            strSQL = "UPDATE T1E1Ports SET T1E1Ports.line_impedance_id = 0"
            strSQL = strSQL & " WHERE T1E1Ports.board_id = " & nBoardID
            strSQL = strSQL & " AND T1E1Ports.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

        End If
        If nPortType = 1044 Or nPortType = 1013 Then

            strSQL = "UPDATE T1E1Ports SET T1E1Ports.crc_processing = 0"
            strSQL = strSQL & " WHERE T1E1Ports.board_id = " & nBoardID
            strSQL = strSQL & " AND T1E1Ports.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

        End If

        ' Only port types 1012 to 1015 copy the companding type from the first Flags row. If Flags
        ' is empty, remote_companding_type is left as it was.
        If nPortType = 1012 Or nPortType = 1013 Or nPortType = 1014 Or nPortType = 1015 Then

            strSQL = "SELECT * FROM Flags"
            rstT1 = dbDatabase.OpenRecordset(strSQL)
            If rstT1.EOF = False Then

                nCompandingType = CByte(rstT1.Fields("companding_type_id").Value)
                strSQL = "UPDATE T1E1Ports SET T1E1Ports.remote_companding_type = " & nCompandingType
                strSQL = strSQL & " WHERE T1E1Ports.board_id = " & nBoardID
                strSQL = strSQL & " AND T1E1Ports.port = " & nPortID
                Call dbDatabase.Execute(strSQL)


            End If
            rstT1.Close()
            rstT1 = Nothing
        End If

        If nPortType = 1045 Or nPortType = 1046 Or nPortType = 1014 Or nPortType = 1015 Then

            strSQL = "UPDATE T1E1Ports SET T1E1Ports.line_build_out_id = 0"
            strSQL = strSQL & " WHERE T1E1Ports.board_id = " & nBoardID
            strSQL = strSQL & " AND T1E1Ports.port = " & nPortID
            Call dbDatabase.Execute(strSQL)


            ' For each call type from 1 to 11, Add is called on T1CallType first, and the UPDATE
            ' then sets the number plan and type on the row matching board, port and call type.
            ' For example, call type 3 gets plan 0 and type 0, and call type 9 gets plan 1 and
            ' type 1.
            For nCallType = 1 To 11
                Call objAddGenericTableT1CallType.Add(dbDatabase, "T1CallType", nBoardID, nPortID, nCallType)

                Select Case nCallType
                    Case 1
                        nNumberPlan = 1
                        nNumberType = 4
                    Case 2, 5, 6, 7, 8, 11
                        nNumberPlan = 1
                        nNumberType = 2
                    Case 3, 4
                        nNumberPlan = 0
                        nNumberType = 0
                    Case 9, 10
                        nNumberPlan = 1
                        nNumberType = 1
                End Select

                strSQL = "UPDATE T1CallType SET T1CallType.number_plan = " & nNumberPlan
                strSQL = strSQL & ", [number_type] = " & nNumberType
                strSQL = strSQL & " WHERE T1CallType.board_id = " & nBoardID
                strSQL = strSQL & " AND T1CallType.port = " & nPortID
                strSQL = strSQL & " AND T1CallType.call_type_id = " & nCallType
                Call dbDatabase.Execute(strSQL)

            Next

            Call objAddGenericTableISDN.Add(dbDatabase, "ISDNPorts", nBoardID, nPortID, Nothing)

            ' nSwitchType is reused here as the ISDN switch type. 1014/1045 get 25 in country 2
            ' and 20 elsewhere; 1015/1046 get 0 in country 2 and 34 elsewhere.
            If nPortType = 1045 Or nPortType = 1014 Then

                If intCountry = 2 Then
                    nSwitchType = 25

                Else
                    nSwitchType = 20
                End If


            Else
                If intCountry = 2 Then
                    nSwitchType = 0

                Else
                    nSwitchType = 34
                End If

            End If

            ' The trailing space is needed because the next fragment starts with WHERE and has no
            ' leading space. The same holds for sod and for the send_restarts and progress tone
            ' statements.
            strSQL = "UPDATE ISDNPorts SET ISDNPorts.switch_type_id = " & nSwitchType & " "
            strSQL = strSQL & "WHERE ISDNPorts.board_id = " & nBoardID
            strSQL = strSQL & " AND ISDNPorts.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

            ' sod holds the SQL literal for calling name propagation. Of the switch types set
            ' above, only 20 is in the True list, so 25, 0 and 34 all give False.
            sod = "False "
            Select Case nSwitchType

                Case 2, 12, 13, 20, 21, 26
                    sod = "True "
                Case 5, 8, 14, 23, 34, 55, 56
                    sod = "False "

            End Select

            strSQL = "UPDATE ISDNPorts SET ISDNPorts.calling_name_propagation_method = " & sod
            strSQL = strSQL & "WHERE ISDNPorts.board_id = " & nBoardID
            strSQL = strSQL & " AND ISDNPorts.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

            nCallerMimic = 2
            nDateFormat = 1

            ' Countries 1, 2 and 8 get 0 for both calling party number type and numbering plan;
            ' every other country gets 2 and 1.
            If intCountry = 1 Or intCountry = 8 Or intCountry = 2 Then
                nCallerMimic = 0
                nDateFormat = 0
            End If

            strSQL = "UPDATE ISDNPorts SET ISDNPorts.calling_party_number_type = " & nCallerMimic
            strSQL = strSQL & " WHERE ISDNPorts.board_id = " & nBoardID
            strSQL = strSQL & " AND ISDNPorts.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

            strSQL = "UPDATE ISDNPorts SET ISDNPorts.calling_party_numbering_plan = " & nDateFormat
            strSQL = strSQL & " WHERE ISDNPorts.board_id = " & nBoardID
            strSQL = strSQL & " AND ISDNPorts.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

            ' The T305 disconnect timer defaults to 15 and is 30 for country 2.
            nUseStatus = 15

            If intCountry = 2 Then nUseStatus = 30

            strSQL = "UPDATE ISDNPorts SET ISDNPorts.disconnect_T305_timer = " & nUseStatus
            strSQL = strSQL & " WHERE ISDNPorts.board_id = " & nBoardID
            strSQL = strSQL & " AND ISDNPorts.port = " & nPortID
            Call dbDatabase.Execute(strSQL)

            Call objAddGenericTablePRI.Add(dbDatabase, "PRIPorts", nBoardID, nPortID, Nothing)

            ' Only 1015 and 1046 reach these steps. send_restarts is cleared for countries 1 and
            ' 8, and co_provides_progress_tones is set only for country 1.
            If nPortType = 1046 Or nPortType = 1015 Then
                If intCountry = 8 Or intCountry = 1 Then
                    strSQL = "UPDATE PRIPorts SET PRIPorts.send_restarts = false "
                    strSQL = strSQL & "WHERE PRIPorts.board_id = " & nBoardID
                    strSQL = strSQL & " AND PRIPorts.port = " & nPortID
                    Call dbDatabase.Execute(strSQL)
                End If

                If intCountry = 1 Then
                    strSQL = "UPDATE ISDNPorts SET ISDNPorts.co_provides_progress_tones = True "
                    strSQL = strSQL & "WHERE ISDNPorts.board_id = " & nBoardID
                    strSQL = strSQL & " AND ISDNPorts.port = " & nPortID
                    Call dbDatabase.Execute(strSQL)
                End If
            End If
        End If

        ' E1MfcR2 is requested per board with no port, and only for 1013 and 1044.
        If nPortType = 1044 Or nPortType = 1013 Then
            Call objAddGenericTableE1MfcR2.Add(dbDatabase, "E1MfcR2", nBoardID, Nothing, Nothing)
        End If

        objAddGenericTableISDN = Nothing
        objAddGenericTablePRI = Nothing
        objAddGenericTableT1CallType = Nothing
        objAddGenericTableE1MfcR2 = Nothing
    End Sub

End Class
