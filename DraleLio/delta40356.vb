Class delta40356

    Public Function NumOperations() As Short
        NumOperations = 1
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        ' The label matches the integer functions below: major 4, minor 0, database 3, build 56.
        PertainsToVersion = "4.0.3.56"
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
        PertainsToBuildID = 56
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleException


        ' There is no WHERE clause, so every keyset row gets both side tone gains set to 1. An
        ' empty table stays empty.
        dbTgt.Execute("UPDATE [Keysets] SET [handset_side_tone_gain] = 1,  [headset_side_tone_gain] = 1")
        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        ' A True result from HandleException makes Resume re-run the failed statement; otherwise
        ' the step leaves via ExitPoint with no progress counted.
        If HandleException("delta40356") Then Resume
        Resume ExitPoint

    End Sub

End Class
