Class delta4000

    Public Function NumOperations() As Short
        ' Matches the three IncrementProgress calls that ApplyTo makes when it runs to the end.
        NumOperations = 3
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        ' The four dot-separated parts of this string are returned separately by the four
        ' functions below.
        PertainsToVersion = "4.0.0.0"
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
        PertainsToDatabaseVersion = 0
        Return PertainsToDatabaseVersion
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 0
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        ' Any failure jumps to HandleException below, so a failing statement is either retried or
        ' the remaining steps are skipped.
        On Error GoTo HandleException

        Dim bFirstPasswordBlank As Boolean
        Dim sEndpoints As Short = 0
        Dim nLowestMissingId As Short
        Dim nHighestMissingId As Short
        Dim nMoveTo As Short
        Dim nPwdCount As Short
        Dim rsFromMove As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim sSQL As String
        Dim sTemp As String
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset

        '
        '   Set cat_N_endpoints in the SoftwareLicenseInfo table
        '
        sSQL = "SELECT * FROM SoftwareLicenseInfo"
        ' Only the first row is read. Each enable flag that is True adds 48, so two enabled flags
        ' give 96 and all four give 192. The total is written even when it is 0.
        rs = dbTgt.OpenRecordset(sSQL)
        If rs.EOF = False Then
            If rs.Fields("enable_dei_one").Value = True Then
                sEndpoints = sEndpoints + 48
            End If
            If rs.Fields("enable_dei_two").Value = True Then
                sEndpoints = sEndpoints + 48
            End If
            If rs.Fields("enable_dei_three").Value = True Then
                sEndpoints = sEndpoints + 48
            End If
            If rs.Fields("enable_dei_four").Value = True Then
                sEndpoints = sEndpoints + 48
            End If

            rs.Edit()
            rs.Fields("cat_N_endpoints").Value = sEndpoints
            rs.Update()
        End If
        rs.Close()
        frController.IncrementProgress()

        '
        '   Fill in other board codes
        '
        sSQL = "UPDATE Boards SET type_id = " & Format("0", 1270) & " WHERE slot_number = 8"
        dbTgt.Execute(sSQL)

        sSQL = "UPDATE Boards SET type_id = " & Format("0", 885) & " WHERE slot_number = 10"
        dbTgt.Execute(sSQL)

        sSQL = "UPDATE Boards SET type_id = " & Format("0", 998) & " WHERE slot_number = 11"
        dbTgt.Execute(sSQL)
        frController.IncrementProgress()

        '
        '   Now password X to password X + 11 in the PasswordsSystem table
        '
        sSQL = "SELECT * FROM PasswordsSystem ORDER BY password_id"
        ' Rows come back in ascending password_id order, so id 1 is seen first when it exists.
        rs = dbTgt.OpenRecordset(sSQL)

        bFirstPasswordBlank = False
        nLowestMissingId = 0
        nHighestMissingId = 0
        ' nHighestMissingId counts every row visited, and nLowestMissingId counts the blank rows
        ' other than id 1. Those rows are deleted together with their folder and menu access rows,
        ' so no access entry points at a removed id. A blank id 1 is kept and only noted.
        Do Until rs.EOF
            rs.Edit()

            If IsDBNull(rs.Fields("Password").Value) = True OrElse _
                (rs.Fields("Password").Value = "") Then

                If rs.Fields("password_id").Value = 1 Then
                    bFirstPasswordBlank = True
                Else
                    nLowestMissingId = nLowestMissingId + 1
                    sTemp = "DELETE * FROM PasswordsSystemFolderAccess WHERE password_id = " & _
                            CLng(rs.Fields("password_id").Value)
                    dbTgt.Execute(sTemp)
                    sTemp = "DELETE * FROM PasswordsSystemMenuAccess WHERE password_id = " & _
                            CLng(rs.Fields("password_id").Value)
                    dbTgt.Execute(sTemp)
                    rs.Delete()
                End If
            End If

            rs.MoveNext()
            nHighestMissingId = nHighestMissingId + 1
        Loop

        rs.Close()

        '
        '   Now, set global flags
        '
        If bFirstPasswordBlank = True Then
            ' Exactly one flag is set. The sum test holds when every row but one was blank and
            ' deleted: for example, four rows with ids 2 to 4 blank give 3 + 1 = 4. An empty table
            ' gives 0 + 1 <> 0 and falls to the last branch.
            If nLowestMissingId + 1 = nHighestMissingId Then
                m_bPasswordsBlank = True
            Else
                m_bPasswordsFirstBlank = True
            End If
        Else
            If nLowestMissingId + 1 = nHighestMissingId Then
                m_bPasswordsFirstEntry = True
            Else
                m_bPasswordsAtLeastOneNotBlank = True
            End If
        End If

        '
        '   Now renumber them and set user name to user0x
        '
        rs = dbTgt.OpenRecordset(sSQL)
        ' Reopens the same ordered query, now without the deleted rows, so the first record is the
        ' lowest remaining id, and this block turns it into the admin account.
        rs.MoveFirst()
        If rs.EOF = False Then
            rs.Edit()

            If IsDBNull(rs.Fields("Description").Value) = False Then
                sTemp = rs.Fields("Description").Value
            Else
                sTemp = ""
            End If
            '
            '   NOTE: The password value in the table at this point is
            '   the encrypted string from the source (3.0.1) database
            '
            If sTemp = "" Then rs.Fields("Description").Value = "Administrator"

            If IsDBNull(rs.Fields("Password").Value) = False Then
                sTemp = rs.Fields("Password").Value
            Else
                sTemp = ""
            End If
            '
            '   See if not blank, set to the default admin password
            '   encrypted by the 4.0.0 encryption
            '
            '   NOTE: This value should be in the newest version
            '   encryption if you build the app and follow
            '   it by executing the 4.0.0 conversion file.
            '
            If sTemp = "" Then
                ' A blank password is replaced by a fixed literal, while a non-blank one is
                ' carried into Password_4_0_plus unchanged.
                rs.Fields("Password_4_0_plus").Value = "µ¾ëÕÉå¹"
            Else
                rs.Fields("Password_4_0_plus").Value = sTemp
            End If
            rs.Fields("UserName").Value = "admin"
            rs.Fields("web_page_and_diagnostics").Value = True
            rs.Fields("linux_account").Value = True
            rs.Fields("Enabled").Value = True
            rs.Update()

            ' First pass, walking backward and stopping at id 1: each other entry and its folder
            ' and menu access rows get 10 added to password_id, so ids 3 and 7 become 13 and 17.
            ' When only id 1 is left, the loop does not run.
            rs.MoveLast()
            Do While (rs.Fields("password_id").Value <> 1) And rs.EOF = False
                rs.Edit()
                nMoveTo = rs.Fields("password_id").Value + 10

                '
                '   Move from one set to another set
                '
                sTemp = _
                    "SELECT * FROM PasswordsSystemFolderAccess WHERE password_id = " & _
                    CLng(rs.Fields("password_id").Value)
                ' Access rows are moved before the password row itself, while the current record
                ' still holds the old id to select them by.
                rsFromMove = dbTgt.OpenRecordset(sTemp)
                Do Until rsFromMove.EOF
                    rsFromMove.Edit()
                    rsFromMove.Fields("password_id").Value = nMoveTo
                    rsFromMove.Update()
                    rsFromMove.MoveNext()
                Loop

                rsFromMove.Close()

                sTemp = _
                    "SELECT * FROM PasswordsSystemMenuAccess WHERE password_id = " & _
                    CLng(rs.Fields("password_id").Value)
                rsFromMove = dbTgt.OpenRecordset(sTemp)
                Do Until rsFromMove.EOF
                    rsFromMove.Edit()
                    rsFromMove.Fields("password_id").Value = nMoveTo
                    rsFromMove.Update()
                    rsFromMove.MoveNext()
                Loop

                rsFromMove.Close()
                rs.Fields("password_id").Value = nMoveTo
                rs.Update()
                rs.MovePrevious()
            Loop

            '
            '   Now, move from the last ID to 1, renumbering
            '
            rs.MoveLast()
            ' Second pass, again from the last record down to id 1. nPwdCount starts at the record
            ' count plus one and drops by one per entry, so with ids 1, 13 and 17 the 17 becomes 4
            ' and the 13 becomes 3. This leaves id 2 free for the Support entry.
            nPwdCount = rs.RecordCount + 1
            Do While (rs.Fields("password_id").Value <> 1) And rs.EOF = False
                rs.Edit()
                nMoveTo = rs.Fields("password_id").Value
                sTemp = _
                    "SELECT * FROM PasswordsSystemFolderAccess WHERE password_id = " & _
                    nMoveTo
                rsFromMove = dbTgt.OpenRecordset(sTemp)
                Do Until rsFromMove.EOF
                    rsFromMove.Edit()
                    rsFromMove.Fields("password_id").Value = nPwdCount
                    rsFromMove.Update()
                    rsFromMove.MoveNext()
                Loop

                rsFromMove.Close()

                sTemp = _
                    "SELECT * FROM PasswordsSystemMenuAccess WHERE password_id = " & _
                    nMoveTo
                rsFromMove = dbTgt.OpenRecordset(sTemp)
                Do Until rsFromMove.EOF
                    rsFromMove.Edit()
                    rsFromMove.Fields("password_id").Value = nPwdCount
                    rsFromMove.Update()
                    rsFromMove.MoveNext()
                Loop

                rsFromMove.Close()

                rs.Fields("password_id").Value = nPwdCount
                ' Each renumbered entry gets a user name built from its new id and its Password
                ' copied into Password_4_0_plus. It is enabled only when that password has at
                ' least six characters; otherwise Enabled keeps its value. Blank non-first
                ' passwords were deleted earlier, so the value read here is not empty.
                rs.Fields("UserName").Value = "user" & Format("0", rs.Fields("password_id").Value)
                sTemp = rs.Fields("Password").Value
                rs.Fields("Password_4_0_plus").Value = sTemp
                If Len(sTemp) >= 6 Then
                    rs.Fields("Enabled").Value = True
                End If
                rs.Update()
                rs.MovePrevious()
                nPwdCount = nPwdCount - 1
            Loop

            '
            '   Now, add a new password besides this password,
            '   encrypted by the 4.0.0 encryption
            '
            rs.AddNew()
            rs.Fields("password_id").Value = 2
            rs.Fields("Description").Value = "Support"
            rs.Fields("Password_4_0_plus").Value = "µ¾ëÕÉå¹"
            rs.Fields("UserName").Value = "support"
            rs.Fields("web_page_and_diagnostics").Value = True
            rs.Fields("linux_account").Value = True
            rs.Update()
        End If
        rs.Close()
        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        ' If HandleException returns True, the failing statement is retried; any other result
        ' exits with the remaining steps skipped.
        If HandleException("delta4000") Then Resume
        Resume ExitPoint

    End Sub

End Class
