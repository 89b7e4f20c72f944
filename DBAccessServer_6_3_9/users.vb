' Deletes users and their step, destination and contact rows, and adds step destinations, all
' through generic table helpers. The class is exposed to COM under a ProgId. DoTask routes the
' task id to one handler and returns 0 on success. On failure it shows an error box and returns
' the error number, so a failing call stops the remaining steps of that handler. The delete
' handlers pass the task data, or its first element, straight to the AddDeleteGeneric helpers. The
' add handler loops over a device array.
Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("Users_NET.Users")> Public Class Users
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        On Error GoTo ubox_err
        Select Case lTaskId
            Case taskid.Delete_User
                Call Delete_Users(dbCurrent, lFolderType, arrTaskData)
            Case taskid.Add_User_Step_Destinations
                Call Add_User_Step_Destinations(dbCurrent, lFolderType, arrTaskData)
            Case taskid.Delete_User_Step_Destinations
                Call Delete_User_Step_Destinations(dbCurrent, lFolderType, arrTaskData)
            Case taskid.Delete_User_Steps
                Call Delete_User_Steps(dbCurrent, lFolderType, arrTaskData)
            Case taskid.Delete_User_Destinations
                Call Delete_User_Destinations(dbCurrent, lFolderType, arrTaskData)
            Case Else:
                Err.Raise(vbObjectError + 1, "DBAccessServer.Users", "Invalid Task ID is specified!")
        End Select
        DoTask = 0
ubox_exit:
        Exit Function
ubox_err:
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume ubox_exit
    End Function

    Private Sub Delete_Users(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' The same task data is applied to five tables in order: the user row first, then its
        ' destinations, steps, step destinations and contacts. An error part way leaves the later
        ' tables untouched.
        Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "Users", arrTaskData)
        Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserDestinations", arrTaskData)
        Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserSteps", arrTaskData)
        Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserStepDests", arrTaskData)
        Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserContacts", arrTaskData)
    End Sub

    Private Sub Add_User_Step_Destinations(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Dim nCount As Short
        Dim nDevice As Short
        Dim nTrunkGroup As Short
        Dim nStart As Short
        Dim nStop As Short
        Dim nStepID As Short
        Dim oGenericTable As New AddGenericTable

        ' Expected layout: element 0 is an array of device numbers, 1 is the step id and 2 is the
        ' trunk group. For ({4, 7}, 3, 1), two UserStepDests rows are added: (3, 1, 4) and (3, 1,
        ' 7). Values above 32767 overflow the Short variables.
        nStepID = arrTaskData(1)
        nTrunkGroup = arrTaskData(2)
        ' The bounds come from the inner device array, so it may start at any index.
        nStart = LBound(arrTaskData(0))
        nStop = UBound(arrTaskData(0))
        For nCount = nStart To nStop
            nDevice = arrTaskData(0)(nCount)
            Call oGenericTable.Add(dbDatabase, "UserStepDests", nStepID, nTrunkGroup, nDevice)
        Next nCount
        oGenericTable = Nothing
    End Sub

    Private Sub Delete_User_Step_Destinations(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "UserStepDests", arrTaskData)
    End Sub

    Private Sub Delete_User_Steps(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' Steps go first, then their destinations, both keyed by the first task element. Here the
        ' ordered variant is used, unlike the plain delete in Delete_Users.
        Call AddDeleteGeneric.DelOrdered_GenericTable(dbDatabase, "UserSteps", arrTaskData(0))
        Call AddDeleteGeneric.DelOrdered_GenericTable(dbDatabase, "UserStepDests", arrTaskData(0))
    End Sub

    Private Sub Delete_User_Destinations(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' Uses only the first task element, with the same ordered delete used for steps.
        Call AddDeleteGeneric.DelOrdered_GenericTable(dbDatabase, "UserDestinations", arrTaskData(0))
    End Sub
End Class
