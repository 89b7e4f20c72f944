''' <summary>
''' Gives every LoopStarts row whose hybrid balance ID is "0" a value based on country: 18 for
''' country 1, 3 otherwise. When a log file is set, each change is logged with the device's
''' extension.
''' </summary>
Class actHybridBalanceID

    Sub Convert()
        Dim nHybridBalance As Short
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        ' Initialize this value according to country
        If m_nCountry = 1 Then
            nHybridBalance = 18
        Else
            nHybridBalance = 3
        End If


        rsTemp = m_dbTarget.OpenRecordset("LoopStarts")
        Do Until rsTemp.EOF
            If rsTemp.Fields("hybrid_balance_id").Value = "0" Then
                If m_strLogFile <> "" Then
                    Dim rsTemp2 As Microsoft.Office.Interop.Access.Dao.Recordset
                    rsTemp2 = m_dbTarget.OpenRecordset("SELECT * FROM [Devices] WHERE [device_id] = " & rsTemp.Fields("device_id").Value)
                    ' The line is written before Edit, so the logged old value is the "0" being
                    ' replaced. The per-row Devices lookup supplies the extension.
                    m_ioLogFile.WriteLine("    For Loop Start " & rsTemp2.Fields("extension").Value & ": Hybrid Balance ID was changed from " & rsTemp.Fields("hybrid_balance_id").Value & " to " & nHybridBalance)
                    rsTemp2.Close()
                End If
                rsTemp.Edit()
                rsTemp.Fields("hybrid_balance_id").Value = nHybridBalance
                rsTemp.Update()
            End If
            rsTemp.MoveNext()
        Loop
        rsTemp.Close()

        frMain.IncrementProgress()

    End Sub

    Function GetOperations() As Short
        ' One step, matching the single IncrementProgress call after the loop.
        GetOperations = 1
    End Function

End Class
