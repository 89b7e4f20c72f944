' Applies one update step to an already migrated target database. It caps echo suppression
' sensitivity in CallConfigurationsPCMA and, for 1.0 or 1.1 sources, turns NTP off in every
' DateAndTime row. The PertainsTo functions report the release this step belongs to. NumOperations
' returns 2, matching the two IncrementProgress calls that ApplyTo makes on the controller form,
' one after each stage.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta12223

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.2.23"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 2

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 23

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim rst As Recordset

        rst = dbTgt.OpenRecordset("CallConfigurationsPCMA")
        With rst

            Do While Not .EOF
                .Edit()

                ' Only values above 3 change, and they drop to 2 rather than 3. For example, 5
                ' becomes 2 while 3 is kept.
                If .Fields("echo_suppression_sensitivity_level").Value > 3 Then
                    .Fields("echo_suppression_sensitivity_level").Value = 2
                End If

                .Update()
                .MoveNext()
            Loop

            .Close()

        End With

        frController.IncrementProgress()

        ' The DateAndTime table did not come into use in the Galdevia configuration
        ' until version 1.2.0.37.
        If m_majorSrcVersion = 1 Then
            ' A 1.0 or 1.1 source passes this test, so a 1.2 source keeps its NTP setting.
            If m_minorSrcVersion < 2 Then
                rst = Nothing
                rst = dbTgt.OpenRecordset("DateAndTime")

                With rst

                    Do While Not .EOF
                        .Edit()
                        .Fields("enable_ntp").Value = False
                        .Update()
                        .MoveNext()
                    Loop

                    .Close()

                End With
            End If
        End If

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' When HandleException returns True, Resume retries the statement that failed; otherwise
        ' control jumps to exitHere and the rest of the step is skipped.
        If HandleException("delta12223") = True Then Resume
        Resume exitHere

    End Sub

End Class
