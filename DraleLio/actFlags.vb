''' <summary>
''' Sets the all-ring hunt-group setup request priority threshold in the first Flags row: 30 for CPU
''' type 990, 5 otherwise. The value is written and logged only when the stored value differs.
''' </summary>
Class actFlags

    Sub Convert()
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nThreshold As Short

        If m_nTargetCPUType = 990 Then
            nThreshold = 30
        Else
            nThreshold = 5
        End If
        rsTemp = m_dbTarget.OpenRecordset("Flags")
        If rsTemp.Fields("all_ring_hg_setup_request_priority_threshold").Value <> nThreshold Then
            ' The log line is built before Edit, so it records the old value.
            If m_strLogFile <> "" Then m_ioLogFile.WriteLine("    The All Ring HG Setup Request Priority Threshhold was changed from " & rsTemp.Fields("all_ring_hg_setup_request_priority_threshold").Value & " to " & nThreshold)
            rsTemp.Edit()
            rsTemp.Fields("all_ring_hg_setup_request_priority_threshold").Value = nThreshold
            rsTemp.Update()
        End If
        frMain.IncrementProgress()
    End Sub

    Function GetOperations() As Short
        GetOperations = 1
    End Function

End Class
