' Sets the all_ring_hg_setup_request_priority_threshold column on every Flags row of the target
' with one SQL UPDATE, choosing the value from the target CPU type.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta2010371

    Public Function NumOperations() As Short
        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "2.0.10.371"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 2

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 0

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 10

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 371

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo errHandler
        Dim szSQL As String

        ' Every system default must be adjusted for Galdevia since the default is still the same numbering
        ' system as the old T-TOPS.
        If m_nTargetCPUType = 878 Or m_nTargetCPUType = 879 Then
            szSQL = "UPDATE [Flags] SET [all_ring_hg_setup_request_priority_threshold] = 5"
            ' Execute applies the UPDATE to every row at once without opening a recordset.
            dbTgt.Execute(szSQL)

            frController.IncrementProgress()

            ' Catch the new IP by Voice system using this version database.
        ElseIf m_nTargetCPUType = 990 Then
            szSQL = "UPDATE [Flags] SET [all_ring_hg_setup_request_priority_threshold] = 30"
            dbTgt.Execute(szSQL)

            frController.IncrementProgress()
        End If
exitHere:
        Exit Sub

errHandler:
        ' True from HandleException retries the failing statement; otherwise the sub exits.
        If HandleException("delta2010371") = True Then Resume
        Resume exitHere

    End Sub

End Class
