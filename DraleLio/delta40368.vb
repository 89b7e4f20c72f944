''' <summary>
''' Upgrade step for 4.0.3.68. It limits concurrent calls on SIP translators whose joined device has
''' type 1276.
''' </summary>
Class delta40368

    ''' <summary>
    ''' Returns one operation, matching the single IncrementProgress call made after the whole loop
    ''' rather than one per row.
    ''' </summary>
    Public Function NumOperations() As Short
        NumOperations = 1
        Return NumOperations
    End Function

    ''' <summary>
    ''' Split by the functions below as major 4, minor 0, database 3, build 68.
    ''' </summary>
    Public Function PertainsToVersion() As String
        PertainsToVersion = "4.0.3.68"
        Return PertainsToVersion
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 4
        Return PertainsToMajorVersion
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
        Return PertainsToMinorVersion
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 3
        Return PertainsToDatabaseVersion
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 68
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleException

        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim sSQL As String

        ' The inner join leaves out translators with no matching Devices row. ORDER BY extension
        ' only fixes the order in which rows are visited.
        sSQL = "SELECT SIPTranslators.device_id, Devices.extension, SIPTranslators.maximum_concurrent_calls " & _
                "FROM SIPTranslators INNER JOIN Devices ON SIPTranslators.device_id = Devices.device_id " & _
                "WHERE Devices.device_type=1276 ORDER BY Devices.extension;"

        rs = dbTgt.OpenRecordset(sSQL)
        While rs.EOF = False
            rs.Edit()
            ' Only 1 and 2 are kept; any other value, such as 0 or 5, becomes 1.
            If (rs.Fields("maximum_concurrent_calls").Value <> 1 And rs.Fields("maximum_concurrent_calls").Value <> 2) Then
                ' Values are read from the joined recordset but written with a separate UPDATE
                ' keyed by device_id.
                sSQL = "UPDATE SIPTranslators SET maximum_concurrent_calls = 1 WHERE device_id =" & CLng(rs.Fields("device_id").Value)
                ' CLng makes device_id a whole number before it is appended, so a device_id of 42
                ' yields "...WHERE device_id =42".
                dbTgt.Execute(sSQL)
            End If
            ' The cursor advances on every row, so rows already at 1 or 2 are simply passed over.
            rs.MoveNext()
        End While
        rs.Close()
        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        ' A retry resumes at the failing statement, such as the UPDATE inside the loop. Otherwise
        ' the step exits via ExitPoint, skipping rs.Close and the progress call.
        If HandleException("delta40368") Then Resume
        Resume ExitPoint

    End Sub


End Class
