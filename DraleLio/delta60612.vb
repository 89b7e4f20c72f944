' Upgrade step for 6.0.6.12. It copies four DHCP tables from m_dbDefault into m_dbTarget through
' TransferTableData. It then sets dbp_access to the text "True" on PasswordsSystem rows in dbTgt
' that have a password_4_0_plus value. Each copy and the final pass report one progress unit,
' which gives the five in NumOperations. The copies use the module-level m_dbDefault and
' m_dbTarget, not the dbSrc and dbTgt arguments.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta60612

    Public Function NumOperations() As Short
        NumOperations = 5
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.0.6.12"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 6
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 12
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim rstSettings As Recordset

        ' Each call names the same table on both sides and passes that table's key column. The
        ' trailing arguments are the same in all four calls.
        TransferTableData(m_dbDefault, "DHCPIPAddressRanges", m_dbTarget, "DHCPIPAddressRanges", "range_id", False, 0, False, False)
        frController.IncrementProgress()
        TransferTableData(m_dbDefault, "DHCPServerOptions", m_dbTarget, "DHCPServerOptions", "option_definition_id", False, 0, False, False)
        frController.IncrementProgress()


        TransferTableData(m_dbDefault, "DHCPServerSettings", m_dbTarget, "DHCPServerSettings", "settings_id", False, 0, False, False)
        frController.IncrementProgress()
        TransferTableData(m_dbDefault, "DHCPServerSubnets", m_dbTarget, "DHCPServerSubnets", "subnet_id", False, 0, False, False)
        frController.IncrementProgress()

        rstSettings = dbTgt.OpenRecordset("PasswordsSystem")
        Do
            If Not DBNull.Value.Equals(rstSettings.Fields("password_4_0_plus").Value) Then
                ' A Null description always qualifies the row. A non-Null description qualifies
                ' only when it is neither "Administrator" nor "Support". Example: descriptions
                ' Null, "Operator" and "Support" give "True", "True" and no change.
                If DBNull.Value.Equals(rstSettings.Fields("description").Value) Then
                    rstSettings.Edit()
                    rstSettings.Fields("dbp_access").Value = "True"
                    rstSettings.Update()
                ElseIf rstSettings.Fields("description").Value <> "Administrator" _
                  And rstSettings.Fields("description").Value <> "Support" Then
                    rstSettings.Edit()
                    rstSettings.Fields("dbp_access").Value = "True"
                    rstSettings.Update()
                End If
            End If
            rstSettings.MoveNext()
        Loop Until rstSettings.EOF
        rstSettings.Close()

        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        If HandleException("delta60612") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
