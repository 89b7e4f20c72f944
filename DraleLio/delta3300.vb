''' <summary>
''' Upgrade step for version 3.3.0.0.
''' </summary>
Class delta3300

    ''' <summary>
    ''' Returns 1 because ApplyTo calls IncrementProgress once, whether or not the Boards update
    ''' runs.
    ''' </summary>
    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String

        Return "3.3.0.0"

    End Function
    Public Function PertainsToMajorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToMinorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToDatabaseVersion() As Integer

        Return 0

    End Function
    Public Function PertainsToBuildID() As Integer

        Return 0

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)
        On Error GoTo HandleException

        'checks if the source DB is considered as Elderix-controlled 
        If m_bSourceIsElderix = False Then
            ' Sets type_id 262 on every Boards row in slot 15; when no row has that slot number
            ' the statement changes nothing.
            dbTgt.Execute("UPDATE Boards SET type_id = 262 WHERE slot_number = 15")
        End If

        'Increment the Progress
        frController.IncrementProgress()

ExitSub:
        Exit Sub

HandleException:
        ' A True result retries the statement that failed, such as the Boards update, before
        ' progress is reported.
        If HandleException("delta3300") Then Resume
        Resume ExitSub
    End Sub
End Class
