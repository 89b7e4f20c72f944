' Adds or changes group-list devices according to a numeric task ID. Task 1 adds one Devices entry
' per row of a two-dimensional arrTaskData and, for SIP group lists, an SIPMBDevices entry. Task 2
' either changes an extension or deletes the group list's rows and cleans up after them. Errors
' are shown through ErrorMessageBox and returned as their number.
Imports Microsoft.Office.Interop

Friend Class GroupList

    Public Function DoTask _
        ( _
            ByRef dbCurrent As Access.Dao.Database, _
            ByRef lTaskId As Integer, _
            ByRef nDeviceType As Short, _
            ByRef arrTaskData As Object _
        ) As Integer

        On Error GoTo ErrHandler

        Select Case lTaskId
            Case 1
                Call Add_QueryGroupLists(dbCurrent, nDeviceType, arrTaskData)

            Case 2
                Call Change_QueryGroupLists(dbCurrent, nDeviceType, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrHandler:
        ' The error is shown to the user before its number is returned. DoTask returns 0 only when
        ' the chosen task finishes without error.
        ErrorMessageBox()

        DoTask = Err.Number
        Resume ExitHere

    End Function

    Private Sub Add_QueryGroupLists _
        ( _
            ByRef dbDatabase As Access.Dao.Database, _
            ByRef nDeviceType As Short, _
            ByRef arrTaskData As Object _
        )

        Dim lDeviceID As Integer
        Dim nIndex As Short
        Dim lHandId As Integer
        Dim nColumnLower As Short
        Dim lType As Integer
        Dim nColumnUpper As Short

        Dim oAddDevices As New AddDevices

        ' The helper is initialised once with the database, then reused for every row of the loop.
        Call oAddDevices.Init(dbDatabase)

        Dim oAddGenericTable As New AddGenericTable

        nColumnLower = LBound(arrTaskData, 2)
        nColumnUpper = UBound(arrTaskData, 2)

        ' In each row, the first column holds lHandId and the second the device name. SIP group
        ' lists also carry a type in the third column, which is stored in SIPMBDevices against the
        ' device ID returned by Add.
        For nIndex = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            lHandId = arrTaskData(nIndex, nColumnLower)
            Dim strDeviceName As String = arrTaskData(nIndex, nColumnLower + 1)

            lDeviceID = oAddDevices.Add(dbDatabase, lHandId, nDeviceType, strDeviceName, Nothing, Nothing, Nothing)

            If nDeviceType = DEVICE_TYPE_SIP_GROUP_LIST Then
                lType = arrTaskData(nIndex, nColumnLower + 2)
                Call oAddGenericTable.Add(dbDatabase, "SIPMBDevices", lDeviceID, lType, 1)
            End If
        Next

        oAddDevices = Nothing
    End Sub

    Private Sub Change_QueryGroupLists _
        ( _
            ByRef dbDatabase As Access.Dao.Database, _
            ByRef nDeviceType As Short, _
            ByRef arrTaskData As Object _
        )

        ' When element 2 is not an object, it is the new extension for the device in element 0.
        ' When it is an object, the device is deleted instead.
        If VarType(arrTaskData(2)) <> vbObject Then
            Call ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            If nDeviceType = DEVICE_TYPE_SIP_GROUP_LIST Then
                Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "SIPMBDevices", arrTaskData(0))
            End If

            Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub

End Class
