Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta125134

    Public Function NumOperations() As Short
        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.5.134"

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

        PertainsToBuildID = 134

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim rst As Recordset

        ' On an empty table EOF is true at once, so no row is edited but progress is still
        ' reported.
        rst = dbTgt.OpenRecordset("TimersAndLimits")

        With rst

            Do While Not .EOF
                .Edit()
                ' All three timers are overwritten on every TimersAndLimits row, whatever they
                ' held before.
                .Fields("lsgs_caller_id_relay_hold_timer").Value = "3747"
                .Fields("lsgs_caller_id_ring_idle_timer").Value = "0"
                .Fields("lsgs_trunk_ring_detection_timer").Value = "4"

                ' Update must come before MoveNext, or DAO drops the pending edit.
                .Update()
                .MoveNext()
            Loop
            .Close()

        End With

        ' This is the only progress step, matching NumOperations = 1.
        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' When HandleException returns True, Resume retries the failing statement; otherwise
        ' control goes to exitHere and progress is not reported.
        If HandleException("delta125134") = True Then Resume
        Resume exitHere

    End Sub

End Class
