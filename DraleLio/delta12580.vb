' Applies this step's data fixes to the target database in two stages. First, for a 1.0 source
' only, Boards rows with board IDs 4, 5, 6, 12, 13 or 14 that carry type 255 are moved to type
' 262. Second, the OS value is read from the source VersionAVDAP table; when it is 5, the email
' system, alternate tone detection and mailbox gateway settings are reset in the target. Each
' stage ends with one IncrementProgress call, matching NumOperations.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta12580

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.5.80"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 5

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 80

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim nOS As Short
        Dim rst As Recordset

        ' Handle the change to board sub-type ID for DB 1.2.5.100/.101
        If StrComp("1", m_majorSrcVersion, CompareMethod.Text) = 0 And StrComp("0", m_minorSrcVersion, CompareMethod.Text) = 0 Then
            rst = dbTgt.OpenRecordset("Boards")

            With rst
                Do While Not .EOF
                    .Edit()
                    ' Every row is opened for edit and updated even when no test matches, so
                    ' unchanged rows are still written back.
                    If .Fields("board_id").Value = "4" Or .Fields("board_id").Value = "5" Or .Fields("board_id").Value = "6" Or _
                            .Fields("board_id").Value = "12" Or .Fields("board_id").Value = "13" Or _
                            .Fields("board_id").Value = "14" Then

                        If .Fields("type_id").Value = "255" Then
                            .Fields("type_id").Value = "262"
                        End If
                    End If
                    .Update()
                    .MoveNext()
                Loop

                .Close()

            End With
        End If

        frController.IncrementProgress()
        ' nOS starts at 5, so an empty VersionAVDAP table still takes the OS 5 branch. When the
        ' table has several rows, the last one read wins.
        nOS = 5
        rst = dbSrc.OpenRecordset("VersionAVDAP")

        ' Find out what OS we're dealing with.
        With rst

            Do While Not .EOF
                nOS = .Fields("os").Value
                .MoveNext()
            Loop

            .Close()

        End With

        ' Handle a change on both systems.
        If nOS = "5" Then
            rst = dbTgt.OpenRecordset("AVDAPInformation")

            With rst

                Do While Not .EOF
                    .Edit()

                    ' Until Galdevia codes this new type, I will default it to internal (0).
                    If .Fields("email_system").Value = "1" Or .Fields("email_system").Value = "2" Then
                        .Fields("email_system").Value = "0"
                    End If

                    ' Turn off the alternate tone detection flag by default.
                    If .Fields("alternate_tone_detection_flag").Value = "True" Then
                        .Fields("alternate_tone_detection_flag").Value = "False"
                    End If
                    .Update()
                    .MoveNext()
                Loop

                .Close()

            End With

            rst = dbTgt.OpenRecordset("LocalMailboxes")

            ' Reset e-mail gateway type 3 to 0.
            With rst
                Do While Not .EOF
                    .Edit()

                    If .Fields("email_gateway_type_id").Value = "3" Then
                        .Fields("email_gateway_type_id").Value = "0"
                    End If

                    .Update()
                    .MoveNext()
                Loop

                .Close()

            End With
        End If

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' True from HandleException retries the failing statement; otherwise the remaining work is
        ' skipped.
        If HandleException("delta12580") = True Then Resume
        Resume exitHere

    End Sub

End Class
