' Creates page-port devices and changes or removes them, with DoTask sending task 1 to the add
' path and task 2 to the change path. Each add row makes a device record, then a physical-devices
' record and a PagePorts row, both keyed on the id that the device add returned. The change path
' either rewrites the extension or deletes the id from Devices, PhysicalDevices and PagePorts
' before CleanDatabase runs.
Imports System.Runtime.InteropServices
Imports DBAccessServer_6_3_9.Common
Imports Microsoft.Office.Interop.Access.Dao

<ProgId("PagePort_NET.PagePort")> Public Class PagePort
    ''' <summary>
    ''' Returns 0 on success; otherwise it shows the error box and returns the error number.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case 1
                Add_QueryPagePorts(dbCurrent, nDeviceType, arrTaskData)

            Case 2
                Change_QueryPagePorts(dbCurrent, arrTaskData)

            Case Else
                Err.Raise(&H80040001, "DBAccessServer.Keyset", _
                          "Invalid task id is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrorHandler:
        ErrorMessageBox()
        DoTask = Err.Number
        Resume ExitHere
    End Function

    Private Sub Add_QueryPagePorts(ByRef dbDatabase As Database, ByRef nDeviceType As Short, _
                                   ByRef arrTaskData As Object)
        Dim nCardNumber, nGenericId As Integer
        Dim sExtension As String
        Dim nPhysicalDevices As Short
        Dim nAddOn, nPagePorts As Short
        Dim nStartColumn, nEndColumn, lCurrentColumn, lLastColumn As Integer

        nStartColumn = LBound(arrTaskData, 2)
        nEndColumn = UBound(arrTaskData, 2)
        lCurrentColumn = LBound(arrTaskData, 1)
        lLastColumn = UBound(arrTaskData, 1)

        Dim lRecordCtr As Short

        Dim AddDevice As New AddDevices
        AddDevice.Init(dbDatabase)
        Dim AddPhysicalDevice As New AddPhysicalDevices
        Dim AddGeneric As New AddGenericTable

        For lRecordCtr = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            ' Each row needs five columns counted from the lower bound: card number, extension,
            ' physical device count, add-on and page ports count.
            nCardNumber = arrTaskData(lRecordCtr, nStartColumn)
            sExtension = arrTaskData(lRecordCtr, nStartColumn + 1)

            nGenericId = AddDevice.Add(dbDatabase, nCardNumber, nDeviceType, sExtension)

            nPhysicalDevices = arrTaskData(lRecordCtr, nStartColumn + 2)
            nAddOn = arrTaskData(lRecordCtr, nStartColumn + 3)
            nPagePorts = arrTaskData(lRecordCtr, nStartColumn + 4)

            AddPhysicalDevice.Add(dbDatabase, nGenericId, nPhysicalDevices, nAddOn, nPagePorts)

            ' The physical device count read from the row is stored with the PagePorts row as
            ' well.
            AddGeneric.Add(dbDatabase, "PagePorts", nGenericId, nPhysicalDevices)
        Next

        AddDevice = Nothing
        AddPhysicalDevice = Nothing
        AddGeneric = Nothing
    End Sub

    Private Sub Change_QueryPagePorts(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        ' A non-object in slot 2 is the new extension for the device id in slot 0; an object there
        ' selects removal.
        If VarType(arrTaskData(2)) <> vbObject Then
            ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Del_GenericTable(dbDatabase, "PhysicalDevices", arrTaskData(0))
            Del_GenericTable(dbDatabase, "PagePorts", arrTaskData(0))
            CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub

End Class
