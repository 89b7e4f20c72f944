Class delta5010

    Public Function NumOperations() As Short
        NumOperations = 4
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "5.0.1.0"
        Return PertainsToVersion
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 5
        Return PertainsToMajorVersion
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
        Return PertainsToMinorVersion
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 1
        Return PertainsToDatabaseVersion
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 0
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        ' Any failure jumps to HandleException, which either retries the failing statement or
        ' skips the remaining steps.
        On Error GoTo HandleException

        Dim sSQL As String

        frController.AddFeatureCode("348", 149, False, True, False)
        frController.IncrementProgress()

        ' The two transfers are independent of each other and of the UPDATE below, which only
        ' touches UserDestinations.
        TransferTableData(m_dbDefault, "ConferenceGlobalSettings", m_dbTarget, "ConferenceGlobalSettings", _
                                "conference_global_id", False, 0, False, False)
        frController.IncrementProgress()

        TransferTableData(m_dbDefault, "UserGlobalSettings", m_dbTarget, "UserGlobalSettings", _
                                "user_global_settings_id", False, 0, False, False)
        frController.IncrementProgress()

        '
        '   Fix the message waiting indicator settings
        '   for Message Waiting Indicator, pulse MWI, and delayed pulse MWI
        '   to enable redlight.
        '
        sSQL = "UPDATE [UserDestinations] SET [mwi] = Yes WHERE [dest_type] In " & _
                "(1000,1001,1002)"
        ' Yes is the Access SQL true literal. Rows with other dest_type values keep their mwi
        ' setting, and rows already set are rewritten unchanged.
        dbTgt.Execute(sSQL)

        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        If HandleException("delta5010") Then Resume
        Resume ExitPoint
    End Sub

End Class
