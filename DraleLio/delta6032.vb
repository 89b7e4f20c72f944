Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Upgrade step for 6.0.3.2. It moves each username to username_6_0_plus and links it to a Users
''' row, creating that row when needed.
''' </summary>
Friend Class delta6032

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.0.3.2"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 3
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 2
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim dbSQL As String
        Dim dbRs As Recordset
        Dim dbrs2 As Recordset
        Dim dbUsername As String
        Dim bExists As Boolean
        Dim lngID As Integer

        ' Created temporary username_6_0_plus field in PasswordsSystem table as
        ' migration point for username field from old tables to be transferred
        ' to PasswordsSystem.username_6_0_plus (due to new user profile functionality).
        ' So, copy data from username to username_6_0_plus, clear username,
        ' then add user to Users table (if they're not in there already)

        dbSQL = "SELECT * FROM PasswordsSystem ORDER BY password_id"
        dbRs = dbTgt.OpenRecordset(dbSQL)

        Do Until dbRs.EOF

            dbRs.Edit()
            ' A Null username cannot be assigned to a String and raises an error that goes to
            ' Proc_Err.
            dbUsername = dbRs.Fields("username").Value
            dbRs.Fields("username_6_0_plus").Value = dbUsername
            dbRs.Fields("username").Value = ""

            dbSQL = "SELECT * FROM Users ORDER BY user_id"
            ' Users is reopened for every password row, so users added in earlier passes are seen
            ' both by the login match and by the id search.
            dbrs2 = dbTgt.OpenRecordset(dbSQL)
            bExists = False
            ' lngID ends at the first free user_id, and this depends on the ORDER BY user_id.
            ' Example: ids 1, 2, 4 give lngID 3.
            lngID = 1

            Do Until dbrs2.EOF

                dbrs2.Edit()
                'update user_id
                If lngID = dbrs2.Fields("user_id").Value Then lngID = lngID + 1
                'add user to db if necessary
                If Not IsDBNull(dbrs2.Fields("login").Value) Then
                    ' Every Users row with a matching login gets this password_id, not just the
                    ' first.
                    If dbUsername = dbrs2.Fields("login").Value Then
                        dbrs2.Fields("password_id").Value = dbRs.Fields("password_id").Value
                        bExists = True
                    End If
                Else
                    'do nothing
                End If
                dbrs2.Update()
                dbrs2.MoveNext()

            Loop

            dbrs2.Close()

            'add it now if we need to (i.e. if dbUsername does not exist)
            If Not bExists And dbRs.Fields("password_id").Value <> 1 And _
            dbRs.Fields("password_id").Value <> 2 Then

                'proceed
                dbrs2 = dbTgt.OpenRecordset("Users")
                dbrs2.AddNew()
                dbrs2.Fields("user_id").Value = lngID
                dbrs2.Fields("login").Value = dbUsername
                dbrs2.Fields("password_id").Value = dbRs.Fields("password_id").Value
                dbrs2.Update()
                dbrs2.Close()

            End If

            ' The PasswordsSystem edit begun before the Users scan is committed only here, after
            ' the Users changes.
            dbRs.Update()
            dbRs.MoveNext()

        Loop

        dbRs.Close()

        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        If HandleException("delta6032") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
