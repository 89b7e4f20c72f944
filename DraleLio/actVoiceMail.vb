''' <summary>
''' Applies voice mail defaults in three stages: an optional hostname and DHCP reset, an optional
''' e-mail system reset to None, and an unconditional copy of the source voice mail type into AVDAP.
''' When that type is 5 or 6, it also clears e-mail and alternate tone detection and disables
''' mailbox gateways of type 3. It then marks every local mailbox for re-initialisation and warns
''' the user. m_bDefaultHostnameAndDHCP and m_bDefaultEmailSystem gate the first two stages. Each
''' stage opens, edits and closes its own recordset on m_dbTarget, and progress advances once at the
''' end.
''' </summary>
Friend Class actVoiceMail

    Public Sub Convert()

        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rs2 As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim szCpcTable As String
        Dim szIPSTable As String
        Dim szProcessorModel As String
        Dim szNewEmailSystem As String = ""

        If m_bDefaultHostnameAndDHCP Then

            ' A cabinet upgrade value of 3 targets IPSSettings instead of CpcIPPorts. szCpcTable
            ' and szIPSTable hold field names rather than table names, so the same code below
            ' edits either table.
            If m_nCabinetUpgrade <> 3 Then
                rs = m_dbTarget.OpenRecordset("CpcIPPorts")
                szCpcTable = "hostname"
                szIPSTable = "ip_address_assignment_dhcp"
                szProcessorModel = "Base"
            Else
                rs = m_dbTarget.OpenRecordset("IPSSettings")
                szCpcTable = "ips_hostname"
                szIPSTable = "ips_ip_address_assignment_dhcp"
                szProcessorModel = "Processing"
            End If

            If m_strLogFile <> "" Then
                ' Logging runs before Edit so the old hostname and DHCP flag can still be read.
                ' The DHCP line appears only when DHCP was off.
                m_ioLogFile.WriteLine("    For the " & szProcessorModel & " Server: Hostname was changed from '" & _
                                   rs.Fields(szCpcTable).Value & "' to '" & _
                                   "IT-5000'")

                If Not rs.Fields(szIPSTable).Value Then
                    m_ioLogFile.WriteLine("    For the " & szProcessorModel & " Processor: DHCP was enabled")
                End If
            End If

            rs.Edit()
            rs.Fields(szCpcTable).Value = "IT-5000"
            rs.Fields(szIPSTable).Value = True
            rs.Update()
            rs.Close()

        End If

        If m_bDefaultEmailSystem Then
            rs = m_dbTarget.OpenRecordset("AVDAPInformation")

            ' szNewEmailSystem is filled with the name of the current code for the log. A code
            ' outside 1 to 3 leaves it empty, and a code of 0 suppresses the log line altogether.
            Select Case rs.Fields("email_system").Value
                Case 1
                    szNewEmailSystem = "MAPI"
                Case 2
                    szNewEmailSystem = "VIM"
                Case 3
                    szNewEmailSystem = "SMTP/POP3"
            End Select

            If m_strLogFile <> "" And rs.Fields("email_system").Value <> 0 Then
                m_ioLogFile.WriteLine("    The E-mail System type was changed from " & szNewEmailSystem & " to None")
            End If

            rs.Edit()

            rs.Fields("email_system").Value = 0

            rs.Update()
            rs.Close()

        End If


        'First determine what type the source Voice Mail System was

        rs = m_dbTarget.OpenRecordset("VersionAVDAP")
        ' Every AVDAP row gets the os value read from the first VersionAVDAP row.
        m_dbTarget.Execute("UPDATE [AVDAP] SET [voice_mail_type] = " & CLng(rs.Fields("os").Value))

        If rs.Fields("os").Value = 5 Or rs.Fields("os").Value = 6 Then

            'The Voice Mail System was SuperVision which is retired in this release, so disable all supported features


            'Set the Email system to None
            rs.Close()
            rs = m_dbTarget.OpenRecordset("AVDAPInformation")

            ' Edit is opened once so that a single Update saves both the e-mail and tone changes.
            ' If the earlier stage already set e-mail to 0, nothing is logged here a second time.
            rs.Edit()
            If rs.Fields("email_system").Value > 0 Then

                Select Case rs.Fields("email_system").Value
                    Case 1
                        szNewEmailSystem = "MAPI"
                    Case 2
                        szNewEmailSystem = "VIM"
                    Case 3
                        szNewEmailSystem = "SMTP/POP3"
                End Select

                If m_strLogFile <> "" Then
                    m_ioLogFile.WriteLine("    The E-mail System type was changed from " & szNewEmailSystem & " to None")
                End If

                rs.Fields("email_system").Value = 0
            End If

            If rs.Fields("alternate_tone_detection_flag").Value Then
                If m_strLogFile <> "" Then
                    m_ioLogFile.WriteLine("    The Voice Mail Alternate Tone Detection flag was changed to No")
                End If

                rs.Fields("alternate_tone_detection_flag").Value = False
            End If

            rs.Update()
            rs.Close()

            'For Each local mailbox, change the email gateway type to DISABLED if currently set to SYNC
            rs = m_dbTarget.OpenRecordset("SELECT * FROM [LocalMailboxes] WHERE [email_gateway_type_id] = 3")
            ' Only mailboxes whose gateway type is 3 are selected, so each is set to 0 and logged
            ' once. The Devices lookup supplies the extension for the log line.
            While Not rs.EOF

                rs.Edit()
                rs.Fields("email_gateway_type_id").Value = 0 'DISABLED
                rs.Update()

                If m_strLogFile <> "" Then
                    rs2 = m_dbTarget.OpenRecordset("SELECT * FROM [Devices] WHERE [device_id] = " & _
                                                   CLng(rs.Fields("device_id").Value))

                    m_ioLogFile.WriteLine("    For Local Mailbox " & rs2.Fields("extension").Value & _
                                          ": The E-mail Gateway type was changed from E-mail Synchronization to Disabled")
                    rs2.Close()
                End If

                rs.MoveNext()

            End While

            rs.Close()

            'All Local Mailboxes will need to be re-initialized and the user must re-record all Voice Mail Recordings
            m_dbTarget.Execute("UPDATE [LocalMailboxes] SET [initialized_flag] = " & True)
            WriteWarningToPipeAndLog("All Local Mailboxes will need to be re-initialized and all Voice Mail Recordings re-recorded.")

        Else
            rs.Close()
        End If

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function

End Class
