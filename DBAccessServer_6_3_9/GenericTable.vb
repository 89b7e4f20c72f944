' Maps a numeric task ID to an add or delete routine in AddDeleteGeneric for the table that
' TableName resolves from lFolderType. arrTaskData is positional: element 1 chooses ordered or
' unordered handling, and elements 0 and 2 are passed on as data. Any error, including an unknown
' task ID, is returned as its number, with 0 meaning success.
Imports Microsoft.Office.Interop

Friend Class GenericTable

    Public Function DoTask _
        ( _
            ByRef dbDatabase As Access.Dao.Database, _
            ByRef lTaskId As Integer, _
            ByRef lFolderType As Integer, _
            ByRef arrTaskData As Object _
        ) As Integer

        On Error GoTo ErrHandler

        Dim strTableName As String
        Dim lTypeOfOrder As Integer

        strTableName = TableName(dbDatabase, lFolderType)
        ' A value of -1 selects the unordered routine for tasks 3 and 4. Any other value is passed
        ' to ordered adds as the ordering type.
        lTypeOfOrder = arrTaskData(1)

        Select Case lTaskId
            Case 3
                If lTypeOfOrder = -1 Then
                    Call AddDeleteGeneric.Add_GenericTable(dbDatabase, strTableName, arrTaskData(0), arrTaskData(2))
                Else
                    Call AddDeleteGeneric.AddOrdered_GenericTable(dbDatabase, strTableName, lTypeOfOrder, arrTaskData(0), arrTaskData(2))
                End If

            Case 4
                If lTypeOfOrder = -1 Then
                    Call AddDeleteGeneric.Del_GenericTable(dbDatabase, strTableName, arrTaskData(0))
                Else
                    Call AddDeleteGeneric.DelOrdered_GenericTable(dbDatabase, strTableName, arrTaskData(0))
                End If

            Case 59
                Call AddDeleteGeneric.DelOrdered_GenericTable_with_unique_order(dbDatabase, strTableName, arrTaskData(0))

            Case 61
                Call AddDeleteGeneric.AddOrdered_GenericTable_with_unique_order(dbDatabase, strTableName, lTypeOfOrder, arrTaskData(0), arrTaskData(2))

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrHandler:
        ' The raised error, including an unknown task ID, ends up here, so callers get the number
        ' back instead of an exception.
        DoTask = Err.Number
        Resume ExitHere

    End Function
End Class
