Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta12336

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.3.36"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 3

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 36

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim nOS As Short
        Dim rst As Recordset

        ' 5 is the default when VersionAVDAP has no rows. If there are several rows, the last
        ' row's os wins.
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

        rst = Nothing
        ' Every IPChannelAllocations row goes through Edit and Update, even when nothing is
        ' changed.
        rst = dbTgt.OpenRecordset("IPChannelAllocations")

        With rst

            Do While Not .EOF

                .Edit()

                ' Force basic voicemail ports to '0' since it does not apply to Galdevia.
                If nOS <> "5" Then .Fields("basic_voicemail_ports").Value = "0"

                .Update()

                .MoveNext()
            Loop

            .Close()

        End With

        ' This first progress step covers the voicemail port pass.
        frController.IncrementProgress()

        rst = dbTgt.OpenRecordset("IPCallConfigurations")

        With rst
            ' In v1.2.3.36 of the database, the range for echo supression
            ' changed from 0-7 to 0-3.  This screws up the H323 applications
            ' because they automagically multiply by 2 when communicating via
            '  C++.  Hence, values above 3 are popped down to 2.

            Do While Not .EOF
                .Edit()
                ' For example, 7 becomes 2 and 3 stays 3. Values already inside the new range are
                ' left unchanged.
                If .Fields("echo_suppression_sensitivity_level").Value > 3 Then .Fields("echo_suppression_sensitivity_level").Value = 2
                .Update()
                .MoveNext()
            Loop

            .Close()

        End With

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' When HandleException returns True, the failing statement is retried. Otherwise the
        ' remaining passes are skipped.
        If HandleException("delta12336") = True Then Resume
        Resume exitHere

    End Sub

End Class
