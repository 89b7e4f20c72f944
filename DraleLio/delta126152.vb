' Updates audio diagnostic settings in the target database in two passes. Every Stations row has
' audio_diagnostics_enable_flag turned on. Every AudioDiagnosticsFlags row whose twelve flags are
' all off gets its echo, static, one-way audio and no-audio flags turned on. Each pass ends with
' an IncrementProgress call, matching NumOperations returning 2.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta126152

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.6.152"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 6

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 152

    End Function


    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim rst As Recordset

        ' Many changes were made to the audio diagnostics system.  The main thing is the
        ' AudioDiagnosticsFlags table was implemented to track how many call report problems
        ' occurred.
        rst = dbTgt.OpenRecordset("Stations")

        With rst

            Do While Not .EOF
                .Edit()
                ' The flag is compared with the text False, so a row that is already enabled keeps
                ' its value but still passes through Edit and Update.
                If .Fields("audio_diagnostics_enable_flag").Value = "False" Then .Fields("audio_diagnostics_enable_flag").Value = "True"
                .Update()
                .MoveNext()
            Loop
        End With

        rst.Close()

        frController.IncrementProgress()

        ' Look for totally blank rows and assume that you must never have heard of choppy audio or
        ' frame slips.  Set the new ones to TRUE.
        rst = dbTgt.OpenRecordset("AudioDiagnosticsFlags")

        With rst

            Do While Not .EOF
                .Edit()
                ' All twelve flags must be off for the row to change. If even one is on, for
                ' example choppy_audio_flag, the row keeps its values, and the other eight flags
                ' are never set by this pass.
                If .Fields("echo_flag").Value = "False" And .Fields("static_flag").Value = "False" And .Fields("one_way_audio_flag").Value = "False" And .Fields("no_audio_flag").Value = "False" And .Fields("choppy_audio_flag").Value = "False" And .Fields("too_soft_flag").Value = "False" And .Fields("too_loud_flag").Value = "False" And .Fields("distorted_flag").Value = "False" And .Fields("delayed_audio_flag").Value = "False" And .Fields("clipping_flag").Value = "False" And .Fields("cross_talk_flag").Value = "False" And .Fields("other_flag").Value = "False" Then
                    .Fields("echo_flag").Value = "True"
                    .Fields("static_flag").Value = "True"
                    .Fields("one_way_audio_flag").Value = "True"
                    .Fields("no_audio_flag").Value = "True"
                End If
                .Update()
                .MoveNext()
            Loop

            .Close()

        End With

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' When HandleException returns True, the failing line is retried; otherwise the step ends
        ' at exitHere.
        If HandleException("delta126152") = True Then Resume
        Resume exitHere

    End Sub

End Class
