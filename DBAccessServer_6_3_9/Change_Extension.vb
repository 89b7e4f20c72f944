' Each class exposes a DoTask entry point that sends a numeric task id to a private routine
' working on an open DAO Database. DoTask returns 0 on success, or calls ErrorMessageBox and
' returns the error number. SIPTrunk adds trunk devices with their SIPDevices rows and raises the
' SIP translator's maximum_concurrent_calls by the number of rows added; its cleanup path lowers
' that count again and deletes the rows. SpeedDial deletes speed dial rows. SpidDnTei adds
' BRIPortsInfo and BRITei rows for one board and port, or deletes them and renumbers what remains.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class SIPTrunk

    ''' <summary>
    ''' Task 1 adds trunks and task 2 modifies or cleans them up. The private routines have no
    ''' handler of their own, so an error raised inside them is caught by VBHandler here, and the
    ''' DoTask = 0 step is skipped.
    ''' </summary>
    Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo VBHandler
        Dim dr As Recordset
        Dim sSQL As String
        Select Case lTaskId
            Case 1  'Add SIP Trunk
                Call Add_QueryTrunks(dbCurrent, nDeviceType, arrTaskData)
            Case 2  'Modify SIP Trunk
                Call Change_QueryTrunks(dbCurrent, arrTaskData)

            Case Else
                ' Raising this jumps to VBHandler, so an unknown id returns vbObjectError + 1
                ' instead of 0.
                Err.Raise(vbObjectError + 1, "DBAccessServer.SIPTrunk", "Invalid Task ID is specified")
        End Select

        'return success
        DoTask = 0

Quit:
        Exit Function
VBHandler:
        Call ErrorMessageBox()
        DoTask = Err.Number
        ' Resume Quit clears the error state before leaving, so the caller sees only the returned
        ' number.
        Resume Quit
    End Function
    ''' <summary>
    ''' arrTaskData is two-dimensional: each row holds a device id, an extension id and a SIP device
    ''' id in the first three columns. Each row first gets a device row through AddDevices, whose
    ''' returned id then links a SIPDevices row to that SIP device.
    ''' </summary>
    Private Sub Add_QueryTrunks(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim i As Short, nMin As Short, nMax As Short, lDeviceId As Integer, sSQL As String
        Dim lNewDeviceId As Integer
        Dim lSipDeviceId As Integer, sXtnsId As String
        Dim nKeyMin As Short, nKeyMax As Short
        Dim rsDevice As Recordset
        Dim objDeviceComm As New AddDevices
        Call objDeviceComm.Init(dbDatabase)
        Dim objActionMsgGeneric As New AddGenericTable
        nMin = LBound(arrTaskData, 1)
        nMax = UBound(arrTaskData, 1)
        nKeyMin = LBound(arrTaskData, 2)
        nKeyMax = UBound(arrTaskData, 2)
        ' Add a trunk
        For i = nMin To nMax
            lDeviceId = arrTaskData(i, nKeyMin)
            sXtnsId = arrTaskData(i, nKeyMin + 1)
            lSipDeviceId = arrTaskData(i, nKeyMin + 2)
            lNewDeviceId = objDeviceComm.Add(dbDatabase, lDeviceId, nDeviceType, sXtnsId, Nothing, Nothing, Nothing)
            Call objActionMsgGeneric.Add(dbDatabase, "SIPDevices", lNewDeviceId, lSipDeviceId, Nothing)
        Next i
        ' Get the translator
        sSQL = "SELECT * FROM SIPTranslators WHERE device_id = " & lSipDeviceId
        ' lSipDeviceId still holds the value from the last row of the loop, so the translator that
        ' is updated is the one named by the final row.
        rsDevice = dbDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
        Call rsDevice.Edit()
        ' The count grows by the number of rows added. For example, rows 0 to 2 give 2 - 0 + 1 =
        ' 3, so a value of 10 becomes 13. Only the first matching record is edited.
        rsDevice.Fields("maximum_concurrent_calls").Value = rsDevice.Fields("maximum_concurrent_calls").Value + nMax - nMin + 1
        Call rsDevice.Update(UpdateTypeEnum.dbUpdateRegular, False)
        objDeviceComm = Nothing
        objActionMsgGeneric = Nothing
        Call rsDevice.Close()
        rsDevice = Nothing
    End Sub
    ''' <summary>
    ''' If element 2 is not an object, the rollback path changes extensions using elements 0 and 2.
    ''' Otherwise element 0 is an array of ids whose added rows are undone.
    ''' </summary>
    Private Sub Change_QueryTrunks(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        Dim lDeviceID As Object, nMin As Short, nMax As Short, nKeyMin As Short
        Dim lSipDeviceId As Integer, rsSipDev As Recordset, rsDevice As Recordset, sSQL As String

        'If a rollback
        If (VarType(arrTaskData(2)) <> vbObject) Then
            'Change the device extension
            ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            'If we are cleaning up after the execution of the original task...

            'get the limits for the lDeviceID in the array
            nMin = LBound(arrTaskData(0))
            ' The bounds of the id array give the number of trunks to remove from the translator's
            ' call count.
            nMax = UBound(arrTaskData(0))

            'get the single device value stored in lDeviceID
            lDeviceID = arrTaskData(0)

            nKeyMin = LBound(lDeviceID)
            ' Only the first id is used to find the SIPDevices row, and from it the translator.
            lSipDeviceId = lDeviceID(nKeyMin)

            sSQL = "SELECT * FROM SIPDevices WHERE sip_device_id = " & lSipDeviceId
            rsSipDev = dbDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

            ' rsSipDev must still be open here, because its peer extension field is the device_id
            ' that selects the translator.
            sSQL = "SELECT * FROM SIPTranslators WHERE device_id = " & rsSipDev.Fields("sip_device_peer_extension").Value
            rsDevice = dbDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

            'reduce the maximum concurrent calls
            rsDevice.Edit()
            ' This reverses the increment in Add_QueryTrunks. For example, ids 0 to 2 subtract 3,
            ' so 13 goes back to 10. Both recordsets are closed before the rows are deleted below.
            rsDevice.Fields("maximum_concurrent_calls").Value = rsDevice.Fields("maximum_concurrent_calls").Value - nMax + nMin - 1

            rsDevice.Update(UpdateTypeEnum.dbUpdateRegular, False)

            rsSipDev.Close()
            rsDevice.Close()
            rsSipDev = Nothing
            rsDevice = Nothing


            'delete the Devices
            Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

            'delete the SIPDevices
            Call Del_GenericTable(dbDatabase, "SIPDevices", arrTaskData(0))

            'cleanup
            Call CleanDatabase(dbDatabase, arrTaskData(0), 1)

        End If
    End Sub

End Class
<System.Runtime.InteropServices.ProgId("SpeedDial_NET.SpeedDial")>
Public Class SpeedDial

    ''' <summary>
    ''' Only task 16 is handled. Any other id returns vbObjectError + 1 through the handler.
    ''' </summary>
    Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        On Error GoTo VBHandler
        Dim dr As Recordset
        Dim sSQL As String

        Select Case lTaskId
            Case 16 : Call Remove_QuerySpeedDials(dbCurrent, lFolderType, arrTaskData)
            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.Keyset", "Invalid task id is specified!")
        End Select

        'return success
        DoTask = 0

Quit:
        Exit Function
VBHandler:
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume Quit
    End Function
    ''' <summary>
    ''' The same arrTaskData is passed first to the delete and then to CleanDatabase, with 10 as its
    ''' third argument.
    ''' </summary>
    Private Sub Remove_QuerySpeedDials(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' Delete the SpeedDials
        Call Del_GenericTable(dbDatabase, "SpeedDialNumbers", arrTaskData)
        'cleanup
        Call CleanDatabase(dbDatabase, arrTaskData, 10)
    End Sub

End Class

<System.Runtime.InteropServices.ProgId("SpidDnTei_NET.SpidDnTei")>
Public Class SpidDnTei

    ''' <summary>
    ''' Task 21 adds rows and task 22 deletes rows. Other ids raise an error, which makes DoTask
    ''' return vbObjectError + 1.
    ''' </summary>
    Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        On Error GoTo VBHandler
        Dim dr As Recordset
        Dim sSQL As String
        Select Case lTaskId
            Case 21
                Call Add_SpidDnTei(dbCurrent, lFolderType, arrTaskData)
            Case 22
                Call Delete_SpidDnTei(dbCurrent, lFolderType, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
        End Select

        'return success
        DoTask = 0

Quit:
        Exit Function
VBHandler:
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume Quit
    End Function
    ''' <summary>
    ''' arrTaskData(0) is an array of numbers, arrTaskData(1) is the board id and arrTaskData(2) is
    ''' the port. Every number gets a BRITei row, and a BRIPortsInfo row unless the product type
    ''' excludes it.
    ''' </summary>
    Private Sub Add_SpidDnTei(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Dim objPort As New AddGenericTable
        Dim objPortConfig As New AddGenericTable
        Dim rsVerDB As Recordset, nProduct As Short
        Dim iMin As Short, iMax As Short
        Dim i As Short, nPortType As Short
        Dim nBoardId As Byte, nPort As Byte
        Dim lId As Short
        'get the product id
        rsVerDB = dbDatabase.OpenRecordset("VersionDatabase")
        nProduct = rsVerDB.Fields("product").Value
        Call rsVerDB.Close()

        rsVerDB = Nothing

        'get the product type value
        nPortType = (nProduct And &HF)

        'get the filter header
        nBoardId = arrTaskData(1)
        nPort = arrTaskData(2)

        'get the array limits
        iMin = LBound(arrTaskData(0))
        iMax = UBound(arrTaskData(0))

        'add the requested SpidDn rows.
        For i = iMin To iMax
            ' Each element is converted to Short, so a value outside that range raises an overflow
            ' that DoTask's handler reports.
            lId = arrTaskData(0)(i)

            'if not a bri board then
            If Not (nPortType = 1) And Not (nPortType = 5) And Not (nPortType = 8) Then
                Call objPort.Add(dbDatabase, "BRIPortsInfo", nBoardId, nPort, lId)
            End If

            Call objPort.Add(dbDatabase, "BRITei", nBoardId, nPort, lId)
        Next i

        objPort = Nothing
        objPortConfig = Nothing
    End Sub
    ''' <summary>
    ''' arrTaskData is two-dimensional, and its first row supplies the board id and the port in
    ''' columns 0 and 1. The same array goes to both deletes before the remaining rows of that port
    ''' are renumbered.
    ''' </summary>
    Private Sub Delete_SpidDnTei(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Dim rs As Recordset
        Dim sSQL As String
        Dim nBoardId As Byte
        Dim nPort As Byte
        Dim i As Short

        'delete the rows from the BRIPortsInfo table
        Call Del_GenericTable(dbDatabase, "BRIPortsInfo", arrTaskData)

        'delete the rows from the BRITei table
        Call Del_GenericTable(dbDatabase, "BRITei", arrTaskData)

        'get the board id and the port
        nBoardId = arrTaskData(0, 0)
        nPort = arrTaskData(0, 1)

        'Get the remaining rows of the port
        sSQL = "SELECT * FROM BRIPortsInfo"
        sSQL = sSQL & " WHERE BRIPortsInfo.board_id = " & nBoardId
        sSQL = sSQL & " AND BRIPortsInfo.port = " & nPort
        sSQL = sSQL & " ORDER BY BRIPortsInfo.number;"

        rs = dbDatabase.OpenRecordset(sSQL)

        'REAssign the PTN
        i = 0
        ' The rows are read in number order while i counts their position, and any row numbered
        ' above its position is lowered to it. This closes the gaps left by the deletes. For
        ' example, remaining numbers 1, 3, 4 become 1, 2, 3.
        With rs
            Do Until .EOF
                i = i + 1
                If (i < .Fields("number").Value) Then
                    rs.Edit()
                    rs.Fields("Number").Value = i
                    rs.Update()
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        End With

        rs = Nothing

        ' Get the remaining rows of the port
        sSQL = "SELECT * FROM BRITei"
        sSQL = sSQL & " WHERE BRITei.board_id = " & nBoardId
        sSQL = sSQL & " AND BRITei.port = " & nPort
        sSQL = sSQL & " ORDER BY BRITei.number;"
        rs = dbDatabase.OpenRecordset(sSQL)

        'REAssign the PTN
        i = 0
        ' The same gap-closing renumbering is applied to the BRITei rows of the same board and
        ' port.
        With rs
            Do Until .EOF
                i = i + 1
                If (i < .Fields("number").Value) Then
                    rs.Edit()
                    rs.Fields("Number").Value = i
                    rs.Update()
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        End With

        rs = Nothing

    End Sub

End Class
