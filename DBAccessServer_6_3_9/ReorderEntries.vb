Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Task 25 reorders the entries of the table that the folder type names, in the way DBServer
''' reorders SIPRouteSets. Errors reach DBServer, which shows them, rolls the task back and returns
''' their number.
''' </summary>
Friend Class ReorderEntries
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        Select Case lTaskId
            Case TASK_REORDER_EXT_ENTRIES
                Reorder_Entries(dbCurrent, lFolderType, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.ReorderEntries", "Invalid Task ID is specified!")
        End Select

        DoTask = 0
    End Function

    Private Sub Reorder_Entries(ByRef dbDatabase As Database, ByRef lFolderType As Integer, _
                                ByRef arrTaskData As Object)
        Dim i, nPos, nOldOrder, nNewOrder As Short
        Dim qdf As QueryDef
        Dim rs As Recordset

        qdf = dbDatabase.CreateQueryDef("", "PARAMETERS pDeviceID Long; SELECT * FROM [" & TableName(dbDatabase, lFolderType) & _
                                        "] WHERE device_id = pDeviceID ORDER BY [order];")
        ' Each row holds a device id, a new and an old position, counted from 0; a stored order is
        ' its position + 1. The entry at the old position is parked at 0, the entries between
        ' shift by one towards the old position, and the parked entry takes the new one.
        For i = 0 To UBound(arrTaskData, 1)
            qdf.Parameters("pDeviceID").Value = arrTaskData(i, 0)
            nNewOrder = arrTaskData(i, 1)
            nOldOrder = arrTaskData(i, 2)
            rs = qdf.OpenRecordset(RecordsetTypeEnum.dbOpenDynaset)

            SetOrder(rs, nOldOrder, 0)
            If nNewOrder < nOldOrder Then
                For nPos = nOldOrder - 1 To nNewOrder Step -1
                    SetOrder(rs, nPos, nPos + 2)
                Next nPos
            Else
                For nPos = nOldOrder + 1 To nNewOrder
                    SetOrder(rs, nPos, nPos)
                Next nPos
            End If
            SetOrder(rs, nOldOrder, nNewOrder + 1)
            rs.Close()
        Next i
    End Sub

    ''' <summary>
    ''' Writes nOrder into the entry at position nPos; a position past the last entry raises.
    ''' </summary>
    Private Sub SetOrder(ByRef rs As Recordset, ByVal nPos As Short, ByVal nOrder As Short)
        Dim n As Short

        rs.MoveFirst()
        For n = 1 To nPos
            rs.MoveNext()
        Next n
        rs.Edit()
        rs.Fields("order").Value = nOrder
        rs.Update()
    End Sub
End Class
