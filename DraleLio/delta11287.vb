Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta11287

    Public Function NumOperations() As Short
        NumOperations = 2
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.1.2.87"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 1
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 2
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 87
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Board positions now done independently by the firmware and GUI.  So reset all the ids
        ' to match the slot numbers.  This will be how all new datbases export.  W/o error these
        ' values will never get out of sync.  Database 40361 had 4 and 5 swapped and 40237 had 4 and 5 swapped
        ' and also 10 and 11 swapped.  This fixes those vers 1.1.2.87 and 1.1.2.96 examples

        ' Also set all keysets to not do call data logging b/c it isn't used. Set them to False so that
        ' all new programs force them to be turned on if needed.

        On Error GoTo ErrorHandler

        Dim rs As Recordset
        Dim sqlStmt As String

        ' Board ids 4, 5, 10 and 11 get a slot_number equal to their id, for example board_id 4
        ' sitting in slot 5 moves to slot 4. Other boards are untouched.
        rs = dbTgt.OpenRecordset("Boards")
        While Not rs.EOF

            rs.Edit()

            ' The ids are compared as text. Rows that already match still go through Edit and
            ' Update.
            If rs.Fields("board_id").Value = "4" Then
                If rs.Fields("slot_number").Value <> "4" Then
                    rs.Fields("slot_number").Value = "4"
                End If
            End If

            If rs.Fields("board_id").Value = "5" Then
                If rs.Fields("slot_number").Value <> "5" Then
                    rs.Fields("slot_number").Value = "5"
                End If
            End If

            If rs.Fields("board_id").Value = "10" Then
                If rs.Fields("slot_number").Value <> "10" Then
                    rs.Fields("slot_number").Value = "10"
                End If
            End If

            If rs.Fields("board_id").Value = "11" Then
                If rs.Fields("slot_number").Value <> "11" Then
                    rs.Fields("slot_number").Value = "11"
                End If
            End If

            rs.Update()

            rs.MoveNext()

        End While
        rs.Close()

        frController.IncrementProgress()

        ' After this loop every keyset has logging set to "False". delta1216 later sets all of
        ' them back to "True".
        rs = dbTgt.OpenRecordset("Keysets")
        While Not rs.EOF

            rs.Edit()

            If rs.Fields("call_data_logs_enabled").Value = "True" Then
                rs.Fields("call_data_logs_enabled").Value = "False"
            End If

            rs.Update()

            rs.MoveNext()

        End While

        rs.Close()

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta11287"

        ' True retries the failing statement. False skips to EndRoutine, and the remaining
        ' progress increments are lost.
        If (HandleException(strProcName)) Then
            ' Debug mode
            Resume
        Else
            ' Release mode
            Resume EndRoutine
        End If

EndRoutine:

    End Sub

End Class
