' Applies four independent fix-ups to the target database only, whatever the source version. It
' clamps audio receive ports, resets web themes 5 and 6 to 0 in two tables, and raises a short
' ISDN disconnect timer to 30. Each step reports its own progress, giving the four operations that
' NumOperations declares. An abandoned error skips the remaining steps and their progress.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta20380
    Public Function NumOperations() As Short
        Return 4
    End Function
    Public Function PertainsToVersion() As String
        Return "2.0.3.80"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 3
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 80
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Err_Handler

        Dim rsT As Recordset

        ' clamp to prevent corruption
        rsT = dbTgt.OpenRecordset("IPConnections")
        While Not rsT.EOF
            rsT.Edit()
            ' verify that the audio begin port never gets beyond default
            ' maximum.  this will happen if the maximum number of connections
            ' has been specified and starting port # is high in the range.
            If rsT.Fields("audio_stream_receive_port").Value > 64000 Then
                rsT.Fields("audio_stream_receive_port").Value = 64000
            ElseIf rsT.Fields("audio_stream_receive_port").Value < 1025 Then
                rsT.Fields("audio_stream_receive_port").Value = 1025
            End If
            rsT.Update(1, False)
            rsT.MoveNext()
        End While
        rsT.Close()
        frController.IncrementProgress()

        rsT = dbTgt.OpenRecordset("CpcIPPorts")
        While Not rsT.EOF
            rsT.Edit()
            ' Only themes 5 and 6 are mapped to 0; other values are kept. Rows are rewritten
            ' through Update even when nothing changed.
            If rsT.Fields("web_theme").Value = 5 Or rsT.Fields("web_theme").Value = 6 Then
                rsT.Fields("web_theme").Value = 0
            End If
            rsT.Update(1, False)
            rsT.MoveNext()
        End While
        rsT.Close()
        frController.IncrementProgress()

        rsT = dbTgt.OpenRecordset("IPSSettings")
        While Not rsT.EOF
            rsT.Edit()
            ' Same theme rule, applied to the ips_-prefixed column that delta20371 fills.
            If rsT.Fields("ips_web_theme").Value = 5 Or rsT.Fields("ips_web_theme").Value = 6 Then
                rsT.Fields("ips_web_theme").Value = 0
            End If
            rsT.Update(1, False)
            rsT.MoveNext()
        End While
        rsT.Close()
        frController.IncrementProgress()

        ' Corrections to small timer value
        rsT = dbTgt.OpenRecordset("TimersAndLimits")
        ' Only the record the recordset opens on is checked, and there is no EOF test. An empty
        ' table therefore raises an error here, handled by Err_Handler. For example, 10 becomes 30
        ' and 45 is kept.
        If rsT.Fields("isdn_disconnect_wait_timer").Value < 30 Then
            rsT.Edit()
            rsT.Fields("isdn_disconnect_wait_timer").Value = 30
            rsT.Update(1, False)
        End If
        rsT.Close()
        frController.IncrementProgress()

Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta20380") Then
            Resume
        Else
            Resume Err_Bail
        End If

    End Sub
End Class
