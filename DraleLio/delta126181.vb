' Turns off automatic hybrid balance and automatic error report delivery in the target database.
' Every LoopStarts row gets both hybrid balance flags off, and every CPInformation row gets a
' retest time of 0. Then the current AutomaticDiagnosticsDelivery record has its send flag turned
' off. The two IncrementProgress calls, one after each stage, match NumOperations.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta126181

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.6.181"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 6

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 181

    End Function


    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim rstProd As Recordset
        Dim rstLoopStart As Recordset

        rstLoopStart = dbTgt.OpenRecordset("LoopStarts")

        ' Turn off Auto Hybrid Balance by default.
        With rstLoopStart
            Do While Not .EOF
                .Edit()
                ' Both flags are written on every row, whatever their earlier values were.
                .Fields("auto_hybrid_balance_flag").Value = "False"
                .Fields("hybrid_balance_needs_test").Value = "False"
                .Update()
                .MoveNext()
            Loop
            .Close()
        End With

        rstLoopStart = Nothing

        rstProd = dbTgt.OpenRecordset("CPInformation")

        With rstProd

            Do While Not .EOF
                .Edit()
                .Fields("hybrid_balance_retest_time").Value = "0"
                .Update()
                .MoveNext()
            Loop

            .Close()
        End With

        rstProd = Nothing

        frController.IncrementProgress()

        rstProd = dbTgt.OpenRecordset("AutomaticDiagnosticsDelivery")

        With rstProd
            ' Only the record current on opening, the first one, is changed; no loop runs over
            ' this table.
            .Edit()
            .Fields("automatically_send_error_rpts_flag").Value = "False"
            .Update()
            .Close()
        End With

        rstProd = Nothing

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' A True result retries the statement that failed; otherwise the step stops at exitHere.
        If HandleException("delta126181") = True Then Resume
        Resume exitHere

    End Sub

End Class
