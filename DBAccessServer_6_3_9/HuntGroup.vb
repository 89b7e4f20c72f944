' Adds or changes hunt-group devices according to a numeric task ID. For task 1, each row of a
' two-dimensional arrTaskData gets a Devices entry through AddDevices, and then a hunt group for
' the returned device ID through AddHuntGroups. Task 2 either changes extensions or deletes the
' hunt group together with its related rows. Errors are shown through ErrorMessageBox and returned
' as their number, with 0 meaning success.
Imports Microsoft.Office.Interop

Friend Class HuntGroup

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
                Call Add_QueryHuntGroups(dbCurrent, nDeviceType, arrTaskData)

            Case 2
                Call Change_QueryHuntGroups(dbCurrent, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrHandler:
        ErrorMessageBox()

        DoTask = Err.Number
        Resume ExitHere

    End Function

    Private Sub Add_QueryHuntGroups _
        ( _
            ByRef dbDatabase As Access.Dao.Database, _
            ByRef nDeviceType As Short, _
            ByRef arrTaskData As Object _
        )

        Dim lDeviceID As Integer
        Dim nIndex As Short
        Dim lHandId As Integer
        Dim nColumnLower As Short
        Dim nColumnUpper As Short

        Dim oAddDevices As New AddDevices

        Call oAddDevices.Init(dbDatabase)

        Dim oAddHuntGroup As New AddHuntGroups

        ' Both helpers are initialised with the same database once, before the loop that adds
        ' rows.
        Call oAddHuntGroup.Init(dbDatabase)

        nColumnLower = LBound(arrTaskData, 2)
        nColumnUpper = UBound(arrTaskData, 2)

        For nIndex = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            lHandId = arrTaskData(nIndex, nColumnLower)
            Dim strDeviceName As String = arrTaskData(nIndex, nColumnLower + 1)

            ' The hunt group is keyed by the device ID returned here, so the device must be added
            ' first.
            lDeviceID = oAddDevices.Add(dbDatabase, lHandId, nDeviceType, strDeviceName, Nothing, Nothing, Nothing)
            Call oAddHuntGroup.Add(dbDatabase, lDeviceID)
        Next

        oAddDevices = Nothing
        oAddHuntGroup = Nothing
    End Sub

    Private Sub Change_QueryHuntGroups _
        ( _
            ByRef dbDatabase As Access.Dao.Database, _
            ByRef arrTaskData As Object _
        )

        ' Element 0 is used for the hunt group's own extension change and element 1 for associated
        ' mailbox extensions. A non-object element 2 supplies the new value for both, while an
        ' object there selects deletion.
        If VarType(arrTaskData(2)) <> vbObject Then
            Call ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
            Call ChangeExtension.ChangeAssociatedMailboxExtensions(dbDatabase, arrTaskData(1), arrTaskData(2))
        Else
            ' Deletion removes the rows for element 0 from Devices and the four hunt-group tables,
            ' then clears associated extension IDs and mailbox flags using element 1.
            ' CleanDatabase runs last, for element 0.
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "HuntGroups", arrTaskData(0))
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "HuntGroupMembers", arrTaskData(0))
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "HuntGroupSupervisors", arrTaskData(0))
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "HuntGroupACDAgentIDs", arrTaskData(0))
            Call ChangeExtension.DeleteAssociatedExtensionIDs(dbDatabase, arrTaskData(1))
            Call ChangeExtension.RemoveAssociatedMailboxFlags(dbDatabase, arrTaskData(1))
            Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub

End Class
