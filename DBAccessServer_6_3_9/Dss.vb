' Adds or deletes DSS query devices, choosing by task id 1 or 2 through DoTask. For an add, each
' row of a two-dimensional arrTaskData describes one device. AddDevices creates the Devices row,
' and the id it returns links the physical device and DSS records. A delete removes rows from
' three tables by id, then passes the ids to CleanDatabase. Errors come back as DoTask's return
' value, as in the other task classes.
Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("Dss_NET.Dss")> Public Class Dss

	'
	' Perform a task
	'
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
            ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo Err_

        'Select task to be performed.
        Select Case lTaskId
            Case 1
                Call Add_QueryDSSs(dbCurrent, nDeviceType, arrTaskData)
            Case 2
                Call Change_QueryDSSs(dbCurrent, arrTaskData)
            Case Else
                ' Any id other than 1 or 2 goes to Err_, and DoTask returns vbObjectError + 1.
                Err.Raise(vbObjectError + 1, "DBAccessServer.Dss", "Invalid task id is specified!")
        End Select

        DoTask = 0

Exit_:
        Exit Function

Err_:
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume Exit_
    End Function
    Private Sub Add_QueryDSSs(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim DSSsADPPort, nDSSACPPort, nDSSsCnt As Short
        Dim nDevIndex As Short
        Dim DSSsQueryDeviceID, lDeviceID, lDevFirstIndex, lDevLastIndex As Integer
        Dim lFirstIndex, lLastIndex As Integer
        Dim PhysicalDeviceName As String
        Dim objDevAdd As AddDevices
        Dim objPhysicalDevAdd As AddPhysicalDevices
        Dim objDSSsAdd As AddDSSs

        ' The column bounds locate fields within a row; the row bounds, looped below, pick the
        ' devices.
        lDevFirstIndex = LBound(arrTaskData, 2)
        lDevLastIndex = UBound(arrTaskData, 2)
        lFirstIndex = LBound(arrTaskData, 1)
        lLastIndex = UBound(arrTaskData, 1)

        'Add QueryDSSsS
        objDevAdd = New AddDevices
        ' Init must be called on AddDevices before its Add is used in the loop.
        objDevAdd.Init(dbDatabase)
        objPhysicalDevAdd = New AddPhysicalDevices
        objDSSsAdd = New AddDSSs

        For nDevIndex = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            ' Columns are read relative to the column lower bound: +0 query device id, +1 name, +2
            ' and +3 ports, +4 count. With bound 0 the row (7, "A", 1, 2, 3) uses columns 0 to 4.
            DSSsQueryDeviceID = arrTaskData(nDevIndex, lDevFirstIndex)
            PhysicalDeviceName = arrTaskData(nDevIndex, lDevFirstIndex + 1)

            ' The returned id links the two records added below, so this call must come first.
            lDeviceID = objDevAdd.Add(dbDatabase, DSSsQueryDeviceID, nDeviceType, PhysicalDeviceName, Nothing, Nothing, Nothing)

            DSSsADPPort = arrTaskData(nDevIndex, lDevFirstIndex + 2)
            nDSSACPPort = arrTaskData(nDevIndex, lDevFirstIndex + 3)

            nDSSsCnt = arrTaskData(nDevIndex, lDevFirstIndex + 4)
            Call objPhysicalDevAdd.Add(dbDatabase, lDeviceID, DSSsADPPort, nDSSACPPort, nDSSsCnt)
            Call objDSSsAdd.Add(dbDatabase, lDeviceID)
        Next nDevIndex

        objDevAdd = Nothing
        objPhysicalDevAdd = Nothing
        objDSSsAdd = Nothing
    End Sub

    ''' <summary>
    ''' The ids in arrTaskData(0) are deleted from Devices, PhysicalDevices and DSSsACP, then passed
    ''' to CleanDatabase with 1.
    ''' </summary>
    Private Sub Change_QueryDSSs(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        'Delete Existing Devices
        Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

        'Delete Existing PhyasicalDevices
        Del_GenericTable(dbDatabase, "PhysicalDevices", arrTaskData(0))

        'Delete Existing DSSs
        Del_GenericTable(dbDatabase, "DSSsACP", arrTaskData(0))

        Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
    End Sub
End Class
