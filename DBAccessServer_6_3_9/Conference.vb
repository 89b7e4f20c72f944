' Routes a task id from DoTask to adding or deleting rows in the ConferenceAccessCodes table, and
' reports any failure through the return value. Add_Conference reads an array held in
' arrTaskData(0) and adds one row per element through AddGenericTable. Delete_Conference hands the
' whole arrTaskData to AddDeleteGeneric.Del_GenericTable.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access.Dao

<ProgId("Conference_NET.Conference")> Public Class Conference

    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        ' Errors from the called subs also land in HandleErr, so DoTask returns 0 on success and
        ' Err.Number otherwise.
        On Error GoTo HandleErr

        Select Case lTaskId
            Case TASK_ADD_CONFERENCE
                Add_Conference(dbCurrent, lFolderType, arrTaskData)
            Case TASK_DELETE_CONFERENCE
                Delete_Conference(dbCurrent, lFolderType, arrTaskData)
            Case Else
                Err.Raise(vbObjectError + 20001, "DBAccessServer.Conference", "Invalid Task ID is specified!")
        End Select

CleanUp:

        Exit Function

HandleErr:

        ErrorMessageBox()
        DoTask = Err.Number

        Resume CleanUp

    End Function
    Private Sub Add_Conference(ByRef dbDatabase As Database,
                                             ByRef lFolderType As Integer,
                                             ByRef arrTaskData As Object)


        Dim i As Int16

        Dim nIndex As Int16

        Dim i16LoopCount As Int16
        Dim i16IPArray As Int16
        Dim objAddGenericTable As AddGenericTable

        objAddGenericTable = New AddGenericTable

        ' arrTaskData(0) must itself be an array; each element is narrowed to Int16, so a value
        ' outside that range raises an overflow error that DoTask reports.
        i16IPArray = LBound(arrTaskData(0))
        i16LoopCount = UBound(arrTaskData(0))

        For nIndex = i16IPArray To i16LoopCount
            i = arrTaskData(0)(nIndex)
            With objAddGenericTable
                .Add(dbDatabase, "ConferenceAccessCodes", i, Nothing, Nothing)
            End With
        Next
        objAddGenericTable = Nothing

    End Sub
    Private Sub Delete_Conference(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)

        AddDeleteGeneric.Del_GenericTable(dbDatabase, "ConferenceAccessCodes", arrTaskData)

    End Sub


End Class
