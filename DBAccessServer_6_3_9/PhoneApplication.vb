Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Task 55 deletes phone applications and task 56 phone application profiles, each followed by
''' its cleanup. Errors are shown and their number returned.
''' </summary>
Friend Class PhoneApplication
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case TASK_DELETE_PHONE_APPLICATION
                Del_GenericTable(dbCurrent, "PhoneApplications", arrTaskData)
                CleanDatabase(dbCurrent, arrTaskData, OT_PHONE_APPLICATION)

            Case TASK_DELETE_PHONE_APPLICATION_PROFILE
                Del_GenericTable(dbCurrent, "PhoneApplicationProfiles", arrTaskData)
                CleanDatabase(dbCurrent, arrTaskData, OT_PHONE_APPLICATION_PROFILE)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.PhoneApplication", "Invalid Task ID is specified!")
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
