''' <summary>
''' Edits the first TimersAndLimits row. The caller-ID relay hold timer moves from 2500 to 3747 only
''' if it still holds exactly 2500, so a customised value survives. The ring idle and trunk ring
''' detection timers are always overwritten with 0 and 4. Changes are logged when a log file is set,
''' and progress advances once.
''' </summary>
Friend Class actLSGSTimers
    Public Sub Convert()

        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset

        rs = m_dbTarget.OpenRecordset("TimersAndLimits")

        rs.Edit()
        If rs.Fields("lsgs_caller_id_relay_hold_timer").Value = 2500 Then

            If m_strLogFile <> "" Then
                m_ioLogFile.WriteLine("    The LS/GS Caller-ID Relay Hold Timer was changed from the old " & _
                    " default (2500) to the new default (3747)")
            End If

            rs.Fields("lsgs_caller_id_relay_hold_timer").Value = 3747
        End If
        rs.Fields("lsgs_caller_id_ring_idle_timer").Value = 0
        rs.Fields("lsgs_trunk_ring_detection_timer").Value = 4
        If m_strLogFile <> "" Then
            m_ioLogFile.WriteLine("    The LS/GS Caller-ID Relay Idle Timer was defaulted to 128 Milleseconds")
            m_ioLogFile.WriteLine("    The LS/GS Trunk Ring Detection Timer was defaulted to 384 Milleseconds")
        End If
        rs.Update()

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function


End Class
