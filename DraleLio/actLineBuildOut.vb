''' <summary>
''' Replaces the Auto line build out, stored as the text "4", with "0" on every T1/E1 port, and logs
''' each replaced port when a log file is set. The Boards lookup happens only for logging, to label
''' the port as slot.port, and it is closed before the port row is edited. Progress advances once
''' after the scan.
''' </summary>
Friend Class actLineBuildOut

    Public Sub Convert()

        Dim rsT1E1Ports As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsBoards As Microsoft.Office.Interop.Access.Dao.Recordset

        rsT1E1Ports = m_dbTarget.OpenRecordset("T1E1Ports")

        While Not rsT1E1Ports.EOF

            If rsT1E1Ports.Fields("line_build_out_id").Value = "4" Then
                'No such thing as AUTO in E500, so choose 0DB (DSX-1)
                If m_strLogFile <> "" Then
                    rsBoards = m_dbTarget.OpenRecordset("SELECT * FROM [Boards] WHERE [board_id] = " & _
                        CLng(rsT1E1Ports.Fields("board_id").Value))

                    ' Both numbers are padded to two digits, so slot 3, port 7 prints as 03.07.
                    m_ioLogFile.WriteLine("    For T1/E1 Port " & _
                                      Format(rsBoards.Fields("slot_number").Value, "00") & "." & _
                                      Format(rsT1E1Ports.Fields("Port").Value, "00") & _
                                      ": Line Build Out was changed from Auto to 0 dB (DSX-1)")
                    rsBoards.Close()

                End If

                rsT1E1Ports.Edit()
                rsT1E1Ports.Fields("line_build_out_id").Value = "0"
                rsT1E1Ports.Update()

            End If

            rsT1E1Ports.MoveNext()

        End While

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function

End Class
