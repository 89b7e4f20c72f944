' COM-visible task dispatcher: task 17 deletes StandardAccountCodes rows selected by the task data
' and then cleans the database, while any other task id raises an error.
Imports Microsoft.Office.Interop

<System.Runtime.InteropServices.ProgId("AccountCodes_NET.AccountCodes")> Public Class AccountCodes
    Public Function DoTask(ByRef dbCurrent As Access.Dao.Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer

        On Error GoTo DoTask_Err

        Select Case lTaskId

            Case 17
                Remove_QueryAccountCodes(dbCurrent, lFolderType, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.Keyset", "Invalid task id is specified!")

        End Select

        DoTask = 0

DoTask_End:
        Exit Function

DoTask_Err:
        ErrorMessageBox()
        ' Every error, including the invalid task id, is shown to the user and returned as
        ' Err.Number, so callers get 0 only on success.
        DoTask = Err.Number
        Resume DoTask_End

    End Function
    Private Sub Remove_QueryAccountCodes(ByRef dbDatabase As Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' Rows are deleted before CleanDatabase runs, and both calls receive the same task data.
        Call Del_GenericTable(dbDatabase, "StandardAccountCodes", arrTaskData)
        Call CleanDatabase(dbDatabase, arrTaskData, 7S)
    End Sub
End Class
