Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta61351

    Public Function NumOperations() As Short
        NumOperations = 3
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.1.3.51"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 1
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 3
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 51
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim rst1 As Recordset
        Dim rst3 As Recordset
        Dim rst4 As Recordset
        Dim intOption As Integer
        Dim intRange As Integer
        Dim intStatic As Integer
        Dim dbSQL As String
        Dim dbRs As Recordset
        Dim dbSQL2 As String
        Dim dbSQL3 As String
        Dim dbSQL5 As String
        Dim strLogin As String
        Dim dbSQL4 As String

        If Range61351 = 1 Then
            'special case
            dbSQL = "SELECT DHCPServerOptions.option_definition_id, DHCPServerOptions.ip_address_range_id, DHCPServerOptions.static_ip_address_id FROM DHCPServerOptions"
            rst1 = dbTgt.OpenRecordset(dbSQL)
            Do While Not rst1.EOF
                intOption = rst1.Fields("option_definition_id").Value
                intRange = rst1.Fields("ip_address_range_id").Value
                intStatic = rst1.Fields("static_ip_address_id").Value
                ' Only one-sided references are checked, so a row with both ids 0 or both non-zero
                ' is left alone. Example: range 5 with static 0 looks up range_id 5, and the
                ' option is deleted if no range has that id.
                If intStatic = 0 And intRange <> 0 Then
                    dbSQL3 = "SELECT DHCPIPAddressRanges.range_id FROM DHCPIPAddressRanges WHERE DHCPIPAddressRanges.range_id = " & intRange
                    rst3 = dbTgt.OpenRecordset(dbSQL3)
                    ' EOF right after opening means the lookup found no matching row.
                    If rst3.EOF Then
                        'delete from DHCPServerOptions modGlobal.m_dbTarget as well
                        dbSQL5 = "DELETE option_definition_id FROM DHCPServerOptions WHERE option_definition_id = " & intOption & " AND ip_address_range_id = " & intRange
                        ' The delete matches option id and range id together, so the same option
                        ' tied to other ranges stays.
                        m_dbTarget.Execute(dbSQL5)
                    End If
                    rst3.Close()
                End If
                ' Mirror of the range check, here for static address assignments. The delete is
                ' keyed on the option id and the static id.
                If intStatic <> 0 And intRange = 0 Then
                    dbSQL3 = "SELECT DHCPServerStaticIPAddresses.assignment_id FROM DHCPServerStaticIPAddresses WHERE DHCPServerStaticIPAddresses.assignment_id = " & intStatic
                    rst4 = dbTgt.OpenRecordset(dbSQL3)
                    If rst4.EOF Then
                        'delete from DHCPServerOptions modGlobal.m_dbTarget as well
                        dbSQL5 = "DELETE option_definition_id FROM DHCPServerOptions WHERE option_definition_id = " & intOption & " AND static_ip_address_id = " & intStatic
                        m_dbTarget.Execute(dbSQL5)
                    End If
                    rst4.Close()
                End If
                rst1.MoveNext()
            Loop
            rst1.Close()
        End If
        frController.IncrementProgress()


        ' In Access, LIKE with no wildcards compares like equality, ignoring letter case. So only
        ' logins spelled admin or support, in any case, are kept out of the list.
        dbSQL4 = "SELECT DISTINCT username_6_0_plus FROM PasswordsSystem WHERE username_6_0_plus NOT LIKE 'admin' AND username_6_0_plus NOT LIKE 'support' AND username_6_0_plus NOT IN (SELECT login FROM Users)"
        dbRs = dbTgt.OpenRecordset(dbSQL4)
        Do While Not dbRs.EOF
            strLogin = dbRs.Fields("username_6_0_plus").Value
            ' Access rows are deleted before the PasswordsSystem rows, because this subquery finds
            ' the password_ids through PasswordsSystem and would match nothing once those rows
            ' were gone.
            dbSQL = "DELETE FROM PasswordsSystemFolderAccess WHERE password_id IN (SELECT password_id FROM PasswordsSystem WHERE username_6_0_plus LIKE pLogin)"
            ' The login is bound to pLogin rather than joined into the SQL text, so quotes inside
            ' a login do not change the statement.
            ExecuteForLogin(dbTgt, dbSQL, strLogin)
            dbSQL2 = "DELETE FROM PasswordsSystemMenuAccess WHERE password_id IN (SELECT password_id FROM PasswordsSystem WHERE username_6_0_plus LIKE pLogin)"
            ExecuteForLogin(dbTgt, dbSQL2, strLogin)
            dbSQL3 = "DELETE FROM PasswordsSystem WHERE username_6_0_plus LIKE pLogin"
            ExecuteForLogin(dbTgt, dbSQL3, strLogin)
            dbRs.MoveNext()
        Loop
        dbRs.Close()
        frController.IncrementProgress()

        ' For each username, only the highest password_id is kept. Example: of rows 4, 7 and 9 for
        ' one login, 4 and 7 are removed and 9 stays.
        dbSQL4 = "SELECT DISTINCT username_6_0_plus FROM PasswordsSystem WHERE password_id NOT IN (SELECT max(password_id) FROM PasswordsSystem GROUP BY username_6_0_plus)"
        dbRs = dbTgt.OpenRecordset(dbSQL4)
        Do While Not dbRs.EOF
            ' The order is the same as in the previous stage: folder access, then menu access,
            ' then the password rows themselves.
            strLogin = dbRs.Fields("username_6_0_plus").Value
            ' The max filter is repeated so the kept row's access entries survive. Each login is
            ' listed once.
            dbSQL = "DELETE FROM PasswordsSystemFolderAccess WHERE password_id IN (SELECT password_id FROM PasswordsSystem WHERE password_id NOT IN (SELECT max(password_id) FROM PasswordsSystem GROUP BY username_6_0_plus) AND username_6_0_plus LIKE pLogin)"
            ExecuteForLogin(dbTgt, dbSQL, strLogin)
            dbSQL2 = "DELETE FROM PasswordsSystemMenuAccess WHERE password_id IN (SELECT password_id FROM PasswordsSystem WHERE password_id NOT IN (SELECT max(password_id) FROM PasswordsSystem GROUP BY username_6_0_plus) AND username_6_0_plus LIKE pLogin)"
            ExecuteForLogin(dbTgt, dbSQL2, strLogin)
            dbSQL3 = "DELETE FROM PasswordsSystem WHERE password_id NOT IN (SELECT max(password_id) FROM PasswordsSystem GROUP BY username_6_0_plus) AND username_6_0_plus LIKE pLogin"
            ExecuteForLogin(dbTgt, dbSQL3, strLogin)
            dbRs.MoveNext()
        Loop
        dbRs.Close()
        ' Reported after the third stage, which brings the total to NumOperations.
        frController.IncrementProgress()


Proc_Exit:
        Exit Sub

Proc_Err:
        ' When HandleException returns True, Resume runs the failed statement again. Otherwise the
        ' step ends through Proc_Exit.
        If HandleException("delta61351") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

    ''' <summary>
    ''' Puts a PARAMETERS declaration for a 255-character text pLogin in front of strSQL, binds
    ''' strLogin to it and runs it as a temporary QueryDef. The empty name keeps the query out of
    ''' the database's saved queries. No error is trapped here, so a failure reaches the caller's
    ''' Proc_Err.
    ''' </summary>
    Private Sub ExecuteForLogin(ByVal dbTgt As Database, ByVal strSQL As String, ByVal strLogin As String)
        Dim qdf As QueryDef

        qdf = dbTgt.CreateQueryDef("", "PARAMETERS pLogin Text ( 255 ); " & strSQL)
        qdf.Parameters("pLogin").Value = strLogin
        qdf.Execute()
        qdf.Close()
    End Sub

End Class
