''' <summary>
''' Upgrade step for database version 4, build 60, that sets both side tone gains to 1 on the
''' keysets in one UPDATE statement.
''' </summary>
Class delta32460

    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String

        Return "3.2.4.60"

    End Function
    Public Function PertainsToMajorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToMinorVersion() As Integer

        Return 2

    End Function
    Public Function PertainsToDatabaseVersion() As Integer

        Return 4

    End Function
    Public Function PertainsToBuildID() As Integer

        Return 60

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        'side tone gain fix
        On Error GoTo HandleException
        Dim sSQL As String
        ' With no WHERE clause every Keysets row is overwritten, whatever its previous value, and
        ' an empty table is simply unaffected.
        sSQL = "UPDATE [Keysets] SET [handset_side_tone_gain] = 1, " & _
                " [headset_side_tone_gain] = 1"
        dbTgt.Execute(sSQL)
        'Increment the Progress
        frController.IncrementProgress()

ExitSub:
        Exit Sub

HandleException:
        If HandleException("delta32460") Then Resume
        Resume ExitSub

    End Sub
End Class
