''' <summary>
''' Upgrades the target database to version 4.0.1.16. ApplyTo caps one IP channel allocation, raises
''' three trunk board counts and adds a feature code. It then copies two tables from m_dbDefault
''' into m_dbTarget and carries one AVDAP value across from the source. Each step ends with
''' IncrementProgress, six in all, matching NumOperations. Errors go to HandleException, which
''' either retries or exits early.
''' </summary>
Class delta40116

    Public Function NumOperations() As Short
        NumOperations = 6
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "4.0.1.16"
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
        PertainsToDatabaseVersion = 1
        Return PertainsToDatabaseVersion

    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 16
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleException

        Dim nMaxChServer As Short
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim sSQL As String
        Dim nTrunkBoardsAtMax As Short

        '
        '   Set max channels on NetDSPServer to 3
        '
        nMaxChServer = 3

        sSQL = "SELECT * FROM IPChannelAllocations"
        rs = dbTgt.OpenRecordset(sSQL)
        If rs.EOF = False Then
            ' Only the first IPChannelAllocations row is checked, and 911_emergency is only ever
            ' lowered: 5 becomes 3, while 2 stays 2.
            If rs.Fields("911_emergency").Value > nMaxChServer Then
                rs.Edit()
                rs.Fields("911_emergency").Value = nMaxChServer
                rs.Update()
            End If
        End If
        rs.Close()
        frController.IncrementProgress()

        '
        '   Increase number of trunk boards to 4
        '
        nTrunkBoardsAtMax = 4
        sSQL = "SELECT * FROM MetaDatabase"
        rs = dbTgt.OpenRecordset(sSQL)
        If rs.EOF = False Then
            ' All three board counts are overwritten with 4 whatever they held, including values
            ' higher than 4.
            rs.Edit()
            rs.Fields("bri_boards").Value = nTrunkBoardsAtMax
            rs.Fields("primary_rate_boards").Value = nTrunkBoardsAtMax
            rs.Fields("t1_boards").Value = nTrunkBoardsAtMax
            rs.Update()
        End If
        rs.Close()
        frController.IncrementProgress()

        frController.AddFeatureCode("332", 148, False, True, False)

        frController.IncrementProgress()

        TransferTableData(m_dbDefault, "AdministrationConsole", m_dbTarget, "AdministrationConsole", _
                                "ad_con_id", False, 0, False, False)
        frController.IncrementProgress()

        TransferTableData(m_dbDefault, "SocketConnections", m_dbTarget, "SocketConnections", _
                          "socket_connection_id", False, 4, False, True)
        frController.IncrementProgress()

        '
        '   Transfer AVDAP
        '
        Dim recSrc As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim recTgt As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim fldTgt As Microsoft.Office.Interop.Access.Dao.Field
        Dim nAVValue As Short

        recSrc = dbSrc.OpenRecordset("SELECT * FROM AVDAPInformation")
        recTgt = dbTgt.OpenRecordset("SELECT * FROM AVDAPInformation")

        ' Runs only when both tables have a row. The first target row then always gets
        ' spare_byte_data_1 reset to 0, even if the source lacks that field.
        If recSrc.EOF = False And recTgt.EOF = False Then
            recTgt.Edit()
            recTgt.Fields("spare_byte_data_1").Value = 0
            ' Despite its name, fldTgt walks the source fields, and only to learn whether
            ' spare_byte_data_1 exists there. If it does not, email_attachment_level keeps its
            ' target value.
            For Each fldTgt In recSrc.Fields
                If fldTgt.Name = "spare_byte_data_1" Then
                    nAVValue = recSrc.Fields("spare_byte_data_1").Value
                    ' A source value of 0, or from 10 to 30, is kept; anything else becomes 0. So
                    ' 20 stays 20, while 5 and 31 both give 0.
                    If nAVValue <> 0 And (nAVValue < 10 Or nAVValue > 30) Then
                        recTgt.Fields("email_attachment_level").Value = 0
                    Else
                        recTgt.Fields("email_attachment_level").Value = nAVValue
                    End If
                End If
            Next fldTgt
            recTgt.Update()
        End If

        recSrc.Close()
        recTgt.Close()

        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        ' If HandleException returns True, the failing statement is retried; otherwise the
        ' remaining steps are skipped.
        If HandleException("delta40116") Then Resume
        Resume ExitPoint

    End Sub

End Class
