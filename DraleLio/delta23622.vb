Imports Microsoft.Office.Interop.Access

Class delta23622
    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String
        Return "2.3.6.22"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function

    Public Function PertainsToMinorVersion() As Integer
        Return 3
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        Return 6
    End Function

    Public Function PertainsToBuildID() As Integer
        Return 22
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Dao.Database, ByRef dbTgt As Dao.Database, ByRef frController As frMain)
        On Error GoTo ErrorHandler

        ' Get the previous type and indicate that this is now an update
        Dim strSQL As String
        ' This runs before the copies below, so every report formerly of type 566 already reads as
        ' 545. Both numbers are joined into the SQL text as plain digits.
        strSQL = "UPDATE Reports SET report_type_id = " & CStr(545) & " WHERE report_type_id = " & CStr(566)
        dbTgt.Execute(strSQL)

        ' Fix the reports
        Call TransferTableData(dbTgt, "ReportE1Cards", dbTgt, "ReportT1Cards", "report_id", True, 0, True, False)

        ' Fix the report options
        Dim rsSrc As Dao.Recordset
        Dim rsTgt As Dao.Recordset
        rsSrc = dbTgt.OpenRecordset("ReportOptionsE1")
        rsTgt = dbTgt.OpenRecordset("ReportOptionsT1")
        ' Appends one ReportOptionsT1 row for each ReportOptionsE1 row, in source order. The E1
        ' rows are only read and are left in place.
        Do Until rsSrc.EOF
            rsTgt.AddNew()
            rsTgt.Fields("report_id").Value = rsSrc.Fields("report_id").Value
            rsTgt.Fields("error_statistics_flag").Value = rsSrc.Fields("error_statistics_flag").Value
            rsTgt.Fields("error_thresholds_flag").Value = rsSrc.Fields("error_thresholds_flag").Value
            ' This is the only one of the six fields whose name differs between the tables, so the
            ' E1 flag lands in the T1 flag column.
            rsTgt.Fields("t1_flags_flag").Value = rsSrc.Fields("e1_flags_flag").Value
            rsTgt.Fields("primary_rate_timers_flag").Value = rsSrc.Fields("primary_rate_timers_flag").Value
            rsTgt.Fields("reference_clock_list_flag").Value = rsSrc.Fields("reference_clock_list_flag").Value
            rsTgt.Update()
            rsSrc.MoveNext()
        Loop
        rsTgt.Close()
        rsSrc.Close()

        frController.IncrementProgress()

HandleWay:
        Exit Sub

ErrorHandler:
        ' A True result from HandleException retries the statement that failed; otherwise the sub
        ' exits through HandleWay.
        If HandleException("delta23622") Then Resume
        Resume HandleWay
    End Sub
End Class
