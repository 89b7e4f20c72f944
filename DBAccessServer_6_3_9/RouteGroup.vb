Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Task 13 moves route groups within their device ordering. Errors are shown and their number
''' returned.
''' </summary>
Friend Class RouteGroup
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case TASK_MOVE_DEVICES
                Move_Devices(dbCurrent, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.RouteGroup", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrorHandler:
        ErrorMessageBox()
        DoTask = Err.Number
        Resume ExitHere
    End Function
End Class
