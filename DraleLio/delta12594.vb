' Makes two changes to the target database. For each T1E1Ports row, it scans all of Boards for the
' board with the same board_id; when that board's type is 253 or 261, it sets the port's line
' impedance to 0. It then raises the ISDN disconnect wait timer in TimersAndLimits to at least 30.
' NumOperations returns 2, one per stage.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta12594

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.5.94"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 5

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 94

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim nBoardID As Short
        Dim nTypeID As Short
        Dim rstT1E1 As Recordset
        Dim rstBoard As Recordset

        rstT1E1 = dbTgt.OpenRecordset("T1E1Ports")

        With rstT1E1
            Do While Not .EOF
                .Edit()

                nBoardID = .Fields("board_id").Value
                ' Boards is reopened for every port row, so the work grows as ports times boards.
                ' The port row stays in edit mode through the inner scan, and its Update at the
                ' end of the outer loop saves the impedance change.
                rstBoard = dbTgt.OpenRecordset("Boards")

                With rstBoard

                    Do While Not .EOF
                        .Edit()

                        If .Fields("board_id").Value = nBoardID Then
                            nTypeID = .Fields("type_id").Value
                            If nTypeID = "253" Or nTypeID = "261" Then
                                rstT1E1.Fields("line_impedance_id").Value = "0"
                            End If

                        End If
                        .MoveNext()

                    Loop
                    .Close()

                End With
                .Update()
                .MoveNext()

            Loop
            .Close()

        End With

        frController.IncrementProgress()

        ' Up the isdn disconnect to deal with a problem.
        rstT1E1 = dbTgt.OpenRecordset("TimersAndLimits")
        With rstT1E1

            ' Only the record current after opening, the first one, is read. For example, 12
            ' becomes 30 while 45 stays.
            If .Fields("isdn_disconnect_wait_timer").Value < 30 Then
                .Edit()
                .Fields("isdn_disconnect_wait_timer").Value = 30
                .Update()
            End If

            .Close()
        End With

        frController.IncrementProgress()
exitHere:
        ' On Error Resume Next lets both closes run even when a recordset was already closed in
        ' the body.
        On Error Resume Next
        If Not rstBoard Is Nothing Then rstBoard.Close()
        If Not rstT1E1 Is Nothing Then rstT1E1.Close()
        Exit Sub

errHandler:
        If HandleException("delta12594") = True Then Resume
        Resume exitHere

    End Sub

End Class
