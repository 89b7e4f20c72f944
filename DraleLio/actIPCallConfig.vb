''' <summary>
''' Rewrites each call configuration's echo suppression sensitivity into a code from 0 to 3 by value
''' range. It then forces each IP call configuration's DTMF encoding to code 5, which the log calls
''' RFC 2833. Both passes walk their tables row by row through DAO recordsets on m_dbTarget. Each
''' change is written to m_ioLogFile only when m_strLogFile is set. frMain's progress advances once
''' after each pass, which is why GetOperations returns 2.
''' </summary>
Friend Class actIPCallConfig

    Public Sub Convert()
        Dim nEchoSuppSenseCp7 As Short
        Dim rs1 As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rs2 As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim szNewSense As String

        rs1 = m_dbTarget.OpenRecordset("IPCallConfigurations")

        While Not rs1.EOF
            rs1.Edit()
            ' The old value is kept in nEchoSuppSenseCp7 so the log can still show it after the
            ' field is overwritten. By the ranges below, 30 becomes 1, 60 becomes 2 and 85 becomes
            ' 3, and a negative value also lands on 1.
            nEchoSuppSenseCp7 = rs1.Fields("echo_suppression_sensitivity_level").Value
            If nEchoSuppSenseCp7 = 0 Then
                'no setting change for off
                szNewSense = "Off"
                'no log
            ElseIf nEchoSuppSenseCp7 < 50 Then
                'change minimal <50 to low (1)
                rs1.Fields("echo_suppression_sensitivity_level").Value = 1
                szNewSense = "Low"
            ElseIf nEchoSuppSenseCp7 <= 70 Then
                'change moderate (70) to medium (2)
                rs1.Fields("echo_suppression_sensitivity_level").Value = 2
                szNewSense = "Medium"
            Else
                'change agressive (100) to high (3)
                rs1.Fields("echo_suppression_sensitivity_level").Value = 3
                szNewSense = "High"
            End If

            rs1.Update()
            If m_strLogFile <> "" Then
                m_ioLogFile.WriteLine("    For Call Configuration " & rs1.Fields("call_configuration_id").Value & _
                    ": Echo Suppression Sensitivity Level was converted from " & nEchoSuppSenseCp7 & _
                    " to " & szNewSense)
            End If
            rs1.MoveNext()
        End While
        frMain.IncrementProgress()

        'Change DTMF Encoding setting on CallConfigurationsIP
        rs1 = m_dbTarget.OpenRecordset("CallConfigurationsIP")
        Dim szOption As String = ""

        While Not rs1.EOF
            ' Rows already at 5 are skipped entirely, so running the conversion a second time
            ' changes and logs nothing more.
            If rs1.Fields("dtmf_encoding_setting").Value <> 5 Then
                'Only log changes that add flag
                If m_strLogFile <> "" Then

                    Select Case rs1.Fields("dtmf_encoding_setting").Value
                        Case 0
                            szOption = "G.711 Mu-Law"
                        Case 1
                            szOption = "G.711 A-Law"
                        Case 2
                            szOption = "G.729"
                        Case Else
                            szOption = CStr(rs1.Fields("dtmf_encoding_setting").Value)
                    End Select

                    ' The log names the group by its device's extension, so a Devices row matching
                    ' device_id must exist for the extension to be read.
                    rs2 = m_dbTarget.OpenRecordset("SELECT [extension] FROM [Devices] WHERE [device_id] = " & _
                                                   CLng(rs1.Fields("device_id").Value))

                    m_ioLogFile.WriteLine("    For Node IP Connection Group " & rs2.Fields("extension").Value & ": DTMF Encoding Setting was converted from " & _
                                       szOption & " to RFC 2833")
                End If

                rs1.Edit()
                rs1.Fields("dtmf_encoding_setting").Value = 5
                rs1.Update()


            End If

            rs1.MoveNext()
        End While

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 2

    End Function

End Class
