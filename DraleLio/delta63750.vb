Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Upgrade step for 6.3.7.50. It copies the default AppSuiteConfigurations rows into the target.
''' </summary>
Friend Class delta63750

    ''' <summary>
    ''' Matches the two IncrementProgress calls in ApplyTo, one before and one after the copy.
    ''' </summary>
    Public Function NumOperations() As Short
        NumOperations = 2
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.3.7.50"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 3
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 7
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 50
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)


        On Error GoTo Proc_Err

        frController.IncrementProgress()

        ' Reads m_dbDefault and writes m_dbTarget rather than the dbSrc and dbTgt parameters.
        TransferTableData(m_dbDefault, "AppSuiteConfigurations", m_dbTarget, "AppSuiteConfigurations", "appsuite_configurations_id", False, 0, False, True)

        ' Reached only when TransferTableData returns without an error, or when a retry from
        ' Proc_Err succeeds.
        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        ' A False result from HandleException sends control to Proc_Exit, so only the first
        ' progress unit was counted.
        If HandleException("delta63750") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
