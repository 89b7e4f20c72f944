' Creates and removes the per-board rows in an Access database through DAO, and reorders a port's
' entry in a reference clock list. DoTask is the single entry point: it picks an operation from
' the task id and passes on the open database, the board type and the task data. The add and
' remove paths branch on the same board type numbers, so the tables one path fills for a type
' should match what the other path deletes. Errors from any operation are caught in DoTask and
' returned as its result.
Option Explicit On
Imports Microsoft.Office.Interop
''' <summary>
''' The ProgId lets COM clients create this class as Board_NET.Board; DoTask is its only public
''' member.
''' </summary>
<System.Runtime.InteropServices.ProgId("Board_NET.Board")> Public Class Board

''' <summary>
''' Inserts the dependent rows for one or more boards. arrTaskData is a two-dimensional array with
''' one row per board. Each AddGenericTable instance is kept for one table across all rows, and each
''' Add call gets the table name, the board value and up to two index keys.
''' </summary>
Private Sub Add_QueryBoards(ByRef dbDatabase As Access.Dao.Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
   Dim rsTemp As Access.Dao.Recordset
   Dim porttype As Byte
   Dim maxdsp As Short
   Dim ctrctrl As Short
   Dim ctrdsps As Short
   Dim ctrip_voice As Short
   Dim maxip_voice_channels As Short
   Dim ctrfolder As Short
   Dim firstfolder As Short
   Dim lastfolder As Short

   Dim objAddOptionsBoards As New AddGenericTable
   Dim objAddDSPs As New AddGenericTable
   Dim objAddIPVoiceBoards As New AddGenericTable
   Dim objAddIPVoiceChannels As New AddGenericTable
   Dim objAddPortsErrorUpdate As New AddGenericTable
   Dim objAddPortFolders As New AddGenericTable
   Dim objAddT1ISDNBoards As New AddGenericTable
   Dim objAddPortsInfo As New AddGenericTable
   Dim objAddT1E1Ports As New AddGenericTable
   Dim objAddT1DailyErrorCounts As New AddGenericTable
   Dim objAddT1HourlyErrorCounts As New AddGenericTable

   ' Only these types need the DSP and IP voice channel counts, so the meta table is read only for
   ' them. The counts come from the first record that the forward-only recordset returns.
   If nBoardType = 248 Or nBoardType = 693 Or nBoardType = 740 Or nBoardType = 845 Then
      rsTemp = dbDatabase.OpenRecordset("QueryMetaDatabase", Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
      maxdsp = rsTemp.Fields("dsps").Value
      maxip_voice_channels = rsTemp.Fields("ip_voice_channels").Value
      rsTemp.Close()
   End If

   firstfolder = LBound(arrTaskData, 2)
   lastfolder = UBound(arrTaskData, 2)
   ' The loop runs over the first dimension, so each row adds the rows for one board. Only the
   ' first column of a row is read.
   For ctrfolder = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
      ' This value is later used as board_id in the PortFolders update, so it identifies the board
      ' despite the variable's name.
      porttype = arrTaskData(ctrfolder, firstfolder)

      If nBoardType = 248 Then
         objAddOptionsBoards.Add(dbDatabase, "OptionsBoards", porttype, Nothing, Nothing)
         ' If the meta table gives a dsps count of 0, this loop does not run and no DSP rows are
         ' added.
         For ctrdsps = 1 To maxdsp
            objAddDSPs.Add(dbDatabase, "DSPs", porttype, ctrdsps, Nothing)
         Next
      End If

      If nBoardType = 576 Or nBoardType = 577 Then
         ' Types 576 and 577 get eight numbered ports, each with folder, info and error-update
         ' rows. Type 882 below gets two, and both paths add one T1ISDNBoards row per board.
         For ctrctrl = 1 To 8
            objAddPortFolders.Add(dbDatabase, "PortFolders", porttype, ctrctrl, Nothing)
            objAddPortsInfo.Add(dbDatabase, "PortsInfo", porttype, ctrctrl, Nothing)
            objAddPortsErrorUpdate.Add(dbDatabase, "PortsErrorUpdate", porttype, ctrctrl, Nothing)
         Next
         objAddT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", porttype, Nothing, Nothing)
      End If

      If nBoardType = 882 Then
         For ctrctrl = 1 To 2
            objAddPortFolders.Add(dbDatabase, "PortFolders", porttype, ctrctrl, Nothing)
            objAddPortsInfo.Add(dbDatabase, "PortsInfo", porttype, ctrctrl, Nothing)
            objAddPortsErrorUpdate.Add(dbDatabase, "PortsErrorUpdate", porttype, ctrctrl, Nothing)
         Next
         objAddT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", porttype, Nothing, Nothing)
      End If

      If nBoardType = 1006 Then
         ctrctrl = 1
         objAddPortFolders.Add(dbDatabase, "PortFolders", porttype, ctrctrl, Nothing)
         objAddPortsErrorUpdate.Add(dbDatabase, "PortsErrorUpdate", porttype, ctrctrl, Nothing)
         objAddPortsInfo.Add(dbDatabase, "PortsInfo", porttype, ctrctrl, Nothing)
         objAddT1E1Ports.Add(dbDatabase, "T1E1Ports", porttype, ctrctrl, Nothing)
         ' Error count rows are keyed by board, port and a third index: 8 daily rows and 25 hourly
         ' rows for port 1.
         For ctrdsps = 1 To 8
            objAddT1DailyErrorCounts.Add(dbDatabase, "T1DailyErrorCounts", porttype, ctrctrl, ctrdsps)
         Next
         For ctrdsps = 1 To 25
            objAddT1HourlyErrorCounts.Add(dbDatabase, "T1HourlyErrorCounts", porttype, ctrctrl, ctrdsps)
         Next
         objAddT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", porttype, Nothing, Nothing)
         ' This runs after the PortFolders rows have been added, so it overwrites port_type_id on
         ' the rows just created for this board.
         dbDatabase.Execute("UPDATE PortFolders SET port_type_id = " & 1009 & " WHERE board_id = " & porttype)
      End If

      If nBoardType = 1007 Then
         For ctrctrl = 1 To 2
            objAddPortFolders.Add(dbDatabase, "PortFolders", porttype, ctrctrl, Nothing)
            objAddPortsErrorUpdate.Add(dbDatabase, "PortsErrorUpdate", porttype, ctrctrl, Nothing)
            objAddPortsInfo.Add(dbDatabase, "PortsInfo", porttype, ctrctrl, Nothing)
            objAddT1E1Ports.Add(dbDatabase, "T1E1Ports", porttype, ctrctrl, Nothing)
            ' The counters repeat for each of the two ports. That makes 2 × (4 + 8 + 25) = 74 Add
            ' calls per board, plus one T1ISDNBoards row.
            For ctrdsps = 1 To 8
               objAddT1DailyErrorCounts.Add(dbDatabase, "T1DailyErrorCounts", porttype, ctrctrl, ctrdsps)
            Next
            For ctrdsps = 1 To 25
               objAddT1HourlyErrorCounts.Add(dbDatabase, "T1HourlyErrorCounts", porttype, ctrctrl, ctrdsps)
            Next
         Next
         objAddT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", porttype, Nothing, Nothing)
         dbDatabase.Execute("UPDATE PortFolders SET port_type_id = " & 1011 & " WHERE board_id = " & porttype)
      End If

      If nBoardType = 693 Or nBoardType = 740 Or nBoardType = 845 Then
         objAddT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", porttype, Nothing, Nothing)
         objAddIPVoiceBoards.Add(dbDatabase, "IPBoards", porttype, Nothing, Nothing)
         ' Channels are numbered from 1 to the ip_voice_channels count read from the meta table.
         For ctrip_voice = 1 To maxip_voice_channels
            objAddIPVoiceChannels.Add(dbDatabase, "IPVoiceChannels", porttype, ctrip_voice, Nothing)
         Next
      End If

   Next ctrfolder

   objAddOptionsBoards = Nothing
   objAddDSPs = Nothing
   objAddIPVoiceBoards = Nothing
   objAddIPVoiceChannels = Nothing
   objAddPortsErrorUpdate = Nothing
   objAddPortFolders = Nothing
   objAddT1ISDNBoards = Nothing
   objAddPortsInfo = Nothing
   objAddT1E1Ports = Nothing
   objAddT1DailyErrorCounts = Nothing
   objAddT1HourlyErrorCounts = Nothing

End Sub

''' <summary>
''' Deletes the board's rows from every table that the add path can fill for this board type.
''' OptionsBoards and DSPs are cleared for all types. The same arrTaskData is handed to each delete
''' and to the final cleanup.
''' </summary>
Private Sub Remove_QueryBoards(ByRef dbDatabase As Access.Dao.Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
   AddDeleteGeneric.Del_GenericTable(dbDatabase, "OptionsBoards", arrTaskData)
   AddDeleteGeneric.Del_GenericTable(dbDatabase, "DSPs", arrTaskData)
   If nBoardType = 1006 Or nBoardType = 1007 Then
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PortFolders", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PortsInfo", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1ISDNBoards", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1E1Ports", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1HourlyErrorCounts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1DailyErrorCounts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PortsErrorUpdate", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1CallType", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "ISDNPorts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PRIPorts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "E1MfcR2", arrTaskData)
      ' Renumbering runs after all deletions, so it works on the reference clock list rows that
      ' remain.
      AddDeleteGeneric.RenumberOrdered_GenericTable(dbDatabase, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")
   End If

   If nBoardType = 576 Or nBoardType = 577 Or nBoardType = 882 Then
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PortFolders", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PortsInfo", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1ISDNBoards", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "ISDNPorts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "BRIPorts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "BRIPortsInfo", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "BRIDailyErrorCounts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "BRIHourlyErrorCounts", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "PortsErrorUpdate", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1CallType", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "BRITei", arrTaskData)
      AddDeleteGeneric.RenumberOrdered_GenericTable(dbDatabase, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")
   End If

   If nBoardType = 693 Or nBoardType = 740 Or nBoardType = 845 Then
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "T1ISDNBoards", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "IPBoards", arrTaskData)
      AddDeleteGeneric.Del_GenericTable(dbDatabase, "IPVoiceChannels", arrTaskData)
   End If

   ' Cleanup runs last for every board type, after the type-specific deletes.
   Cleanup.CleanDatabase(dbDatabase, arrTaskData, 6)
End Sub

''' <summary>
''' Returns 0 on success, or the error number when an operation fails. Task 7 adds, 8 removes and 9
''' moves a clock reference entry.
''' </summary>
Public Function DoTask(ByRef dbCurrent As Access.Dao.Database, ByRef lTaskId As Integer, ByRef nBoardType As Short, ByRef arrTaskData As Object) As Integer
   On Error GoTo DAZ_ERR

   Select Case lTaskId
      Case 9
         MoveClockRefLink(dbCurrent, nBoardType, arrTaskData)
      Case 7
         Add_QueryBoards(dbCurrent, nBoardType, arrTaskData)
      Case 8
         Remove_QueryBoards(dbCurrent, nBoardType, arrTaskData)
      Case Else
         ' Any other task id raises an error, which goes to DAZ_ERR like a failure inside an
         ' operation.
         Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
   End Select

   DoTask = 0
DAZ_END:
   Exit Function

DAZ_ERR:
   ' The message box appears before Err.Number is read, and Resume DAZ_END clears the error state
   ' after the number has been stored as the result.
   ErrorMessageBox()
   DoTask = Err.Number
   Resume DAZ_END
End Function

''' <summary>
''' Moves a port's entry within the ordered reference clock lists in PortsInfo. The entry can be
''' moved to a new position in the same list or into another list type. Orders in the affected lists
''' are shifted so that the positions stay consecutive.
''' </summary>
Private Sub MoveClockRefLink(ByRef dbDatabase As Access.Dao.Database, ByRef nBoardType As Short, ByRef arrTaskData As Object)
   Dim nBoardId As Short
   Dim nNewType As Byte
   Dim nNewOrder As Short
   Dim nCurrentType As Byte
   Dim nPort As Short
   Dim nCurrentOrder As Short
   Dim strSQL As String
   Dim strSQLFinal As String
   Dim rs1 As Access.Dao.Recordset
   Dim rs2 As Access.Dao.Recordset

   ' arrTaskData is one-dimensional here, holding in order: board id, current list type, new list
   ' type, new order and port.
   nBoardId = arrTaskData(0)
   nCurrentType = arrTaskData(1)
   nNewType = arrTaskData(2)
   nNewOrder = arrTaskData(3)
   nPort = arrTaskData(4)

   strSQL = "SELECT * FROM PortsInfo "
   strSQLFinal = strSQL & "WHERE board_id = " & CStr(nBoardId)
   strSQLFinal = strSQLFinal & " AND port = " & CStr(nPort)
   ' The port's current position comes from the first PortsInfo row for this board and port. If
   ' there is no such row, reading the field fails and DoTask returns the error.
   rs1 = dbDatabase.OpenRecordset(strSQLFinal, Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
   nCurrentOrder = rs1.Fields("order").Value
   rs1.Close()

   If nCurrentType = nNewType Then
      ' The list query filters only on reference_clock_list_type, so all PortsInfo rows of that
      ' type are reordered, not just this board's rows.
      strSQLFinal = strSQL & "WHERE [reference_clock_list_type] = "
      strSQLFinal = strSQLFinal & CStr(nCurrentType)
      strSQLFinal = strSQLFinal & " ORDER BY [order];"
      rs1 = dbDatabase.OpenRecordset(strSQLFinal, Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

      ' Moving down, for example with orders 1 to 5 and order 2 moved to 4: row 2 becomes 4 and
      ' rows 3 and 4 become 2 and 3, giving 1, 4, 2, 3, 5. Each record is visited once, so every
      ' test uses that row's original order.
      If nNewOrder > nCurrentOrder Then
         Do While Not rs1.EOF
            If rs1.Fields("order").Value = nCurrentOrder Then
               rs1.Edit()
               rs1.Fields("order").Value = nNewOrder
               rs1.Update(1, False)
            ElseIf rs1.Fields("order").Value > nCurrentOrder And rs1.Fields("order").Value <= nNewOrder Then
               rs1.Edit()
               rs1.Fields("order").Value = rs1.Fields("order").Value - 1
               rs1.Update(1, False)
            End If
            rs1.MoveNext()
         Loop
      Else
         ' Moving up shifts the rows from the new order up to just before the current order by +1.
         ' When both orders are equal, only the moved row matches and it keeps its value, so
         ' nothing changes.
         Do While Not rs1.EOF
            If rs1.Fields("order").Value = nCurrentOrder Then
               rs1.Edit()
               rs1.Fields("order").Value = nNewOrder
               rs1.Update(1, False)
            ElseIf rs1.Fields("order").Value >= nNewOrder And rs1.Fields("order").Value < nCurrentOrder Then
               rs1.Edit()
               rs1.Fields("order").Value = rs1.Fields("order").Value + 1
               rs1.Update(1, False)
            End If
            rs1.MoveNext()
         Loop
      End If
      rs1.Close()
   Else
      strSQLFinal = strSQL & "WHERE [reference_clock_list_type] = "
      strSQLFinal = strSQLFinal & CStr(nCurrentType)
      strSQLFinal = strSQLFinal & " ORDER BY [order];"
      rs1 = dbDatabase.OpenRecordset(strSQLFinal, Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

      strSQLFinal = strSQL & "WHERE [reference_clock_list_type] = "
      strSQLFinal = strSQLFinal & CStr(nNewType)
      strSQLFinal = strSQLFinal & " ORDER BY [order];"
      ' Both recordsets are opened before any edit. The moved row belongs to rs2's set only if it
      ' already had the new type when rs2 was opened, and the type change made through rs1 does
      ' not add it to rs2. So the moved row is not shifted by the second loop.
      rs2 = dbDatabase.OpenRecordset(strSQLFinal, Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
      ' In the old list, the moved row takes the new type and new order, and every later row moves
      ' up by one to close the gap. For example, old orders 1, 2, 3 with 2 moved out become 1 and
      ' 2.
      Do While Not rs1.EOF
         If rs1.Fields("order").Value = nCurrentOrder Then
            rs1.Edit()
            rs1.Fields("order").Value = nNewOrder
            rs1.Fields("reference_clock_list_type").Value = nNewType
            rs1.Update(1, False)
         ElseIf rs1.Fields("order").Value > nCurrentOrder Then
            rs1.Edit()
            rs1.Fields("order").Value = rs1.Fields("order").Value - 1
            rs1.Update(1, False)
         End If
         rs1.MoveNext()
      Loop

      ' In the new list, rows at or after the new order shift by +1 to make room. For example, new
      ' orders 1 and 2 with an insert at 1 become 2 and 3, next to the moved row at 1.
      Do While Not rs2.EOF
         If rs2.Fields("order").Value >= nNewOrder Then
            rs2.Edit()
            rs2.Fields("order").Value = rs2.Fields("order").Value + 1
            rs2.Update(1, False)
         End If
         rs2.MoveNext()
      Loop
      rs1.Close()
      rs2.Close()
   End If
End Sub
End Class
