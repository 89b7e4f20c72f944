Class delta5000
    Public Function NumOperations() As Short
        NumOperations = 1
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "5.0.0.0"
        Return PertainsToVersion
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 5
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

        On Error GoTo HandleException

        Dim DSP_ADHOC_OFF As Byte = 0

        Dim sSQL As String
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset

        sSQL = "SELECT * FROM Flags"
        ' Only the first Flags row is changed. An empty table leaves nothing to update, and the
        ' step still counts its progress.
        rs = dbTgt.OpenRecordset(sSQL)
        If rs.EOF = False Then
            ' Edit, the field assignment and Update must run in that order; without Update, DAO
            ' discards the new value when the recordset is closed.
            rs.Edit()
            rs.Fields("dsp_for_adhoc_conf_flag").Value = DSP_ADHOC_OFF
            rs.Update()
        End If
        rs.Close()
        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        ' A True result retries the failing statement; otherwise the step ends at ExitPoint
        ' without counting progress.
        If HandleException("delta5000") Then Resume
        Resume ExitPoint
    End Sub

End Class
