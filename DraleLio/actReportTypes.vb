''' <summary>
''' Runs only when m_bDualT1 is set. It retypes any report whose type is 566 or 545 to 559, clears
''' the E1/T1 card and option tables, and warns the user through WriteWarningToPipeAndLog. Progress
''' advances once whether or not the flag is set.
''' </summary>
Friend Class actReportTypes

    Public Sub Convert()
        ' ******************************************************************************
        ' * Remove any existing T1 and E1 report programming
        ' ******************************************************************************

        Dim rsRecordset As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim queryString As String
        Dim szWhere As String

        ' szWhere is built once and shared, so the UPDATE touches exactly the rows the SELECT
        ' found.
        If m_bDualT1 Then
            szWhere = " WHERE report_type_id IN (" & 566 & _
                                          "," & 545 & ")"

            rsRecordset = m_dbTarget.OpenRecordset("SELECT * FROM Reports" & szWhere)

            If rsRecordset.EOF = False Then
                WriteWarningToPipeAndLog("E1/T1 Report Programming has been detected and removed." & WPF_NEWLINE & _
                                         "Please program new E1/T1/PRI Reports as needed.")

                queryString = "UPDATE Reports" & _
                              " SET report_type_id = " & 559 & _
                              szWhere

                m_dbTarget.Execute(queryString)
                ' These deletes empty the four tables completely, not just the rows tied to the
                ' retyped reports. They run only when at least one matching report was found.
                queryString = "DELETE * FROM ReportE1Cards"
                m_dbTarget.Execute(queryString)
                queryString = "DELETE * FROM ReportT1Cards"
                m_dbTarget.Execute(queryString)
                queryString = "DELETE * FROM ReportOptionsE1"
                m_dbTarget.Execute(queryString)
                queryString = "DELETE * FROM ReportOptionsT1"
                m_dbTarget.Execute(queryString)
            End If

            rsRecordset.Close()
        End If

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function

End Class
