' Adds or changes the extension entries of user extension lists. DoTask picks the add or change
' path by task id and returns 0, or the error number after an error box. The add path reads rows
' of a two-dimensional array and hands each user id and extension to one AddDevices object,
' initialised once for the database. The change path either changes extensions or removes the list
' entirely. It removes the list when the third task element is an object reference.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class UserExtensionList
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo ubox_err
        Select Case lTaskId
            Case Common.taskid.Add_QueryUserExtensionLists
                Call Add_QueryUserExtensionLists(dbCurrent, nDeviceType, arrTaskData)
            Case Common.taskid.Change_QueryUserExtensionLists
                Call Change_QueryUserExtensionLists(dbCurrent, arrTaskData)
            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
        End Select
        DoTask = 0
ubox_exit:
        Exit Function
ubox_err:
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume ubox_exit
    End Function

    Private Sub Add_QueryUserExtensionLists(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim nCount As Short
        Dim lUserID As Integer
        Dim lListID As Integer
        Dim strExtension As String
        Dim nStart As Short
        Dim nStop As Short
        Dim oAddDevices As New AddDevices

        Call oAddDevices.Init(dbDatabase)
        ' Columns are found relative to the lower bound of the second dimension. The user id is in
        ' column nStart and the extension in nStart + 1. For an array (0 To 2, 0 To 1), Add runs
        ' three times with arr(i, 0) and arr(i, 1).
        nStart = LBound(arrTaskData, 2)
        nStop = UBound(arrTaskData, 2)

        For nCount = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            lUserID = arrTaskData(nCount, nStart)
            strExtension = arrTaskData(nCount, nStart + 1)
            lListID = oAddDevices.Add(dbDatabase, lUserID, nDeviceType, strExtension, Nothing, Nothing, Nothing)
        Next nCount
        oAddDevices = Nothing
    End Sub
    Private Sub Change_QueryUserExtensionLists(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        ' arrTaskData(0) identifies the list. A non-object third element, such as a string, is
        ' passed on as the new extension data.
        If VarType(arrTaskData(2)) <> Microsoft.VisualBasic.VariantType.Object Then
            Call ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            ' With an object in the third slot, the list's rows are deleted from three tables in
            ' turn. CleanDatabase runs last. If any call fails, the calls after it are skipped.
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserExtensionListExtensions", arrTaskData(0))
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserExtensionListAgentIDExtensions", arrTaskData(0))
            Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub
End Class
