''' <summary>
''' Upgrade steps for an Access database, one class per release, each applied through DAO to the
''' target database. Every class reports the release it belongs to as a version string and as major,
''' minor, database and build numbers, plus how many progress steps its ApplyTo takes. ApplyTo edits
''' tables, copies settings and adds table data, and calls frController.IncrementProgress once per
''' finished step, so the count from NumOperations matches the calls made on a full run. Errors go
''' to HandleException, which either retries the failing statement or ends the step early.
''' </summary>
Friend Class delta2500

    ''' <summary>
    ''' Number of progress steps ApplyTo reports; it equals the one IncrementProgress call below and
    ''' must change if calls are added or removed.
    ''' </summary>
    Public Function NumOperations() As Short

        NumOperations = 1

    End Function

    ''' <summary>
    ''' Release identifier as text, matching the numeric parts returned by the four methods that
    ''' follow.
    ''' </summary>
    Public Function PertainsToVersion() As String

        PertainsToVersion = "2.5.0.0"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 2

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 5

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 0

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 0

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        ' Any runtime error in the steps below jumps to HandleError instead of propagating to the
        ' caller.
        On Error GoTo HandleError

        'Create BLP Information Table
        TransferTableData(m_dbDefault, "DeviceBaseLineExtensions", m_dbTarget, "DeviceBaseLineExtensions", "", False, 22, True, False)
        ' Counts the table transfer above as this class's single progress step.
        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta2500"

        ' When HandleException returns True, Resume re-runs the exact statement that failed;
        ' otherwise Resume L0 leaves the sub, skipping any remaining steps and their progress
        ' calls.
        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
    Friend Class delta3000

    Public Function NumOperations() As Short

        ' Twelve, one for each IncrementProgress call in ApplyTo; the feature codes and the two
        ' board transfers each count as a single step.
        NumOperations = 12

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "3.0.0.0"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 3

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 0

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 0

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 0

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        ' These locals carry the email settings read from AVDAPInformation over to the new
        ' EmailGatewaySettings table.
        Dim rsAVDAP As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strEmailAddress As String
        Dim strEmailRealName As String
        Dim strEmailUserName As String
        Dim strSMTPServer As String
        Dim strPOPServer As String
        Dim strEmailPassword As String
        Dim strAdminEmailAddress As String
        Dim rsEmailGateway As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strEmailSQL As String
        Dim bEmailSystem As Byte
        Dim nPort As Integer
        Dim rsEchoCancellerSettings As Microsoft.Office.Interop.Access.Dao.Recordset

        On Error GoTo HandleError

        Dim rsLoop As Microsoft.Office.Interop.Access.Dao.Recordset

        ' Visits every LoopStarts row and sets hybrid_balance_id to "1"; an empty table makes no
        ' edits.
        rsLoop = dbTgt.OpenRecordset("LoopStarts")
        Do Until rsLoop.EOF
            rsLoop.Edit()
            rsLoop.Fields("hybrid_balance_id").Value = "1"
            rsLoop.Update()
            rsLoop.MoveNext()
        Loop
        rsLoop.Close()
        rsLoop = Nothing

        frController.IncrementProgress()


        Dim rsCPInfo As Microsoft.Office.Interop.Access.Dao.Recordset

        ' Only the current first row of CPInformation is edited; no EOF check is made, so an empty
        ' table makes Edit raise an error that goes to HandleError.
        rsCPInfo = dbTgt.OpenRecordset("CPInformation")

        rsCPInfo.Edit()
        ' A country value of 0 gives impedance 0, and any other value gives 2.
        If m_nCountry = 0 Then
            rsCPInfo.Fields("loop_start_ac_impedance").Value = 0
        Else
            rsCPInfo.Fields("loop_start_ac_impedance").Value = 2
        End If
        rsCPInfo.Update()
        rsCPInfo.Close()

        frController.IncrementProgress()


        'Add the column named slot_number to the Boards table.
        TransferTableData(m_dbDefault, "Boards", m_dbTarget, "Boards", "slot_number", False, 17, False, False)
        ' Same transfer call as the one for Boards above, applied to BoardsInformation with
        ' board_id; both transfers together count as one progress step.
        TransferTableData(m_dbDefault, "BoardsInformation", m_dbTarget, "BoardsInformation", "board_id", False, 16, False, False)

        ' Progress for the two board table transfers.
        frController.IncrementProgress()

        'Add the new VoIP-TRK+ feature code.
        frController.AddFeatureCode("342", 139, True, True, False)

        'Add the new VPN-REM feature code.
        frController.AddFeatureCode("343", 140, True, True, False)

        'Add the new VPN-ADM feature code.
        frController.AddFeatureCode("344", 141, True, True, False)

        'Add the new ISDN UI feature code.
        frController.AddFeatureCode("347", 142, True, True, False)

        ' The four AddFeatureCode calls above count together as one progress step.
        frController.IncrementProgress()

        'Create Logging Options table
        TransferTableData(m_dbDefault, "LoggingOptions", m_dbTarget, "LoggingOptions", "logging_file_id", False, 0, False, False)
        ' Each table transfer from here to the email settings gets its own progress step.
        frController.IncrementProgress()

        'Create System Loss Plan Table
        TransferTableData(m_dbDefault, "SystemLossPlan", m_dbTarget, "SystemLossPlan", "loss_plan_id", False, 0, False, False)
        frController.IncrementProgress()

        'Create Remote Config Settings Table
        TransferTableData(m_dbDefault, "RemoteConfigSettings", m_dbTarget, "RemoteConfigSettings", "remote_config_id", False, 0, False, False)
        frController.IncrementProgress()

        'Create Echo Canceller Settings Table
        TransferTableData(m_dbDefault, "EchoCancellerSettings", m_dbTarget, "EchoCancellerSettings", "echo_canceller_settings_id", False, 0, False, False)
        frController.IncrementProgress()

        'Create Email Gateway Settings Table
        TransferTableData(m_dbDefault, "EmailGatewaySettings", m_dbTarget, "EmailGatewaySettings", "email_gw_id", False, 0, False, False)
        frController.IncrementProgress()

        'Create System Healthcare Settings Table
        TransferTableData(m_dbDefault, "SystemHealthCareReportSettings", m_dbTarget, "SystemHealthCareReportSettings", "sys_report_id", False, 0, False, False)
        frController.IncrementProgress()

        ' Edits the first row of the EchoCancellerSettings table transferred just above; this
        ' relies on that table holding at least one row.
        rsEchoCancellerSettings = dbTgt.OpenRecordset("EchoCancellerSettings")
        rsEchoCancellerSettings.Edit()
        rsEchoCancellerSettings.Fields("voip_echo_canceller_setting").Value = 0
        rsEchoCancellerSettings.Update()
        rsEchoCancellerSettings.Close()

        ' Progress for the echo canceller setting; the email copy below gets the last of the
        ' twelve steps.
        frController.IncrementProgress()


        'Add the relevant email gateway settings to the new table.
        strEmailSQL = "SELECT avdap_information_id, administrator_email_address, email_address, email_pop_server, email_real_name, email_smtp_port, email_smtp_server, email_system, email_username, email_password FROM AVDAPInformation"
        ' Only the first AVDAPInformation row is read, because the loop below never moves past it.
        rsAVDAP = dbTgt.OpenRecordset(strEmailSQL)

        ' Empty-string defaults mean that, with no AVDAPInformation row, the gateway text fields
        ' are overwritten with empty text, while bEmailSystem and nPort keep their default of 0.
        strEmailAddress = ""
        strEmailRealName = ""
        strEmailUserName = ""
        strSMTPServer = ""
        strPOPServer = ""
        strEmailPassword = ""
        strAdminEmailAddress = ""

        ' Each field is read into a typed local, so a field holding Null fails the conversion and
        ' goes to HandleError.
        If Not rsAVDAP.EOF Then
            strEmailAddress = rsAVDAP.Fields("[email_address]").Value
            strEmailRealName = rsAVDAP.Fields("[email_real_name]").Value
            strEmailUserName = rsAVDAP.Fields("[email_username]").Value
            strSMTPServer = rsAVDAP.Fields("[email_smtp_server]").Value
            strPOPServer = rsAVDAP.Fields("[email_pop_server]").Value
            strEmailPassword = rsAVDAP.Fields("[email_password]").Value
            strAdminEmailAddress = rsAVDAP.Fields("[administrator_email_address]").Value
            bEmailSystem = rsAVDAP.Fields("[email_system]").Value
            nPort = rsAVDAP.Fields("[email_smtp_port]").Value
        End If

        strEmailSQL = "SELECT email_gw_id, administrator_email_address, email_address, email_pop_server, email_real_name, email_smtp_port, email_smtp_server, email_system, email_username, email_password FROM EmailGatewaySettings"
        rsEmailGateway = dbTgt.OpenRecordset(strEmailSQL)

        ' Only the first EmailGatewaySettings row is updated; if that table is empty, nothing is
        ' written and the values read above are dropped.
        If (Not rsEmailGateway.EOF) Then
            rsEmailGateway.Edit()

            ' Each field is written only when it differs, but the end result is the same: every
            ' listed field in the gateway row ends up equal to the AVDAPInformation value.
            If rsEmailGateway.Fields("[email_address]").Value <> strEmailAddress Then
                rsEmailGateway.Fields("[email_address]").Value = strEmailAddress
            End If

            If rsEmailGateway.Fields("[email_real_name]").Value <> strEmailRealName Then
                rsEmailGateway.Fields("[email_real_name]").Value = strEmailRealName
            End If

            If rsEmailGateway.Fields("[email_username]").Value <> strEmailUserName Then
                rsEmailGateway.Fields("[email_username]").Value = strEmailUserName
            End If

            If rsEmailGateway.Fields("[email_smtp_server]").Value <> strSMTPServer Then
                rsEmailGateway.Fields("[email_smtp_server]").Value = strSMTPServer
            End If

            If rsEmailGateway.Fields("[email_pop_server]").Value <> strPOPServer Then
                rsEmailGateway.Fields("[email_pop_server]").Value = strPOPServer
            End If

            If rsEmailGateway.Fields("[email_password]").Value <> strEmailPassword Then
                rsEmailGateway.Fields("[email_password]").Value = strEmailPassword
            End If

            If rsEmailGateway.Fields("[administrator_email_address]").Value <> strAdminEmailAddress Then
                rsEmailGateway.Fields("[administrator_email_address]").Value = strAdminEmailAddress
            End If

            ' email_system and email_smtp_port are compared as numbers against the Byte and
            ' Integer read above, with 0 for both when no source row existed.
            If rsEmailGateway.Fields("[email_system]").Value <> bEmailSystem Then
                rsEmailGateway.Fields("[email_system]").Value = bEmailSystem
            End If

            If rsEmailGateway.Fields("[email_smtp_port]").Value <> nPort Then
                rsEmailGateway.Fields("[email_smtp_port]").Value = nPort
            End If
            ' One Update commits all field changes made since Edit.
            rsEmailGateway.Update()
        End If

        rsAVDAP.Close()
        rsEmailGateway.Close()

        rsAVDAP = Nothing
        rsEmailGateway = Nothing

        ' Final progress step, bringing the total to the twelve reported by NumOperations.
        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta3000"

        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
    Friend Class delta306136

    Public Function NumOperations() As Short

        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "3.0.6.136"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 3

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 0

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 6

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 136

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        Dim rsTrunks As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsCPInfo As Microsoft.Office.Interop.Access.Dao.Recordset
        On Error GoTo HandleError

        rsTrunks = dbTgt.OpenRecordset("Trunks")
        ' CPInformation stays open on its first row for the whole loop and serves as the place
        ' where the reset is flagged.
        rsCPInfo = dbTgt.OpenRecordset("CPInformation")

        ' Every trunk row is visited; with no trunks, the flag is left untouched.
        Do Until rsTrunks.EOF
            rsTrunks.Edit()

            ' For example, transmit "3" and receive "0" sets the flag, while both "0" leaves it
            ' alone; the flag is only ever set to "True" here and never cleared.
            If rsTrunks.Fields("transmit_gain").Value <> "0" Or rsTrunks.Fields("receive_gain").Value <> "0" Then
                ' With an empty CPInformation table, the gains are still reset but no flag is
                ' recorded.
                If Not rsCPInfo.EOF Then
                    rsCPInfo.Edit()
                    rsCPInfo.Fields("defaulted_trunk_gains_on_upgrade").Value = "True"
                    rsCPInfo.Update()
                End If
            End If

            ' Both gains become "0" for every trunk, whether or not they already were.
            rsTrunks.Fields("transmit_gain").Value = "0"
            rsTrunks.Fields("receive_gain").Value = "0"
            rsTrunks.Update()
            rsTrunks.MoveNext()
        Loop
        rsTrunks.Close()
        rsTrunks = Nothing
        rsCPInfo.Close()
        rsCPInfo = Nothing

        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta306136"

        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
    ''' <summary>
    ''' Upgrade step that covers a span of releases instead of a single one, with StartsWith methods
    ''' giving the lower end.
    ''' </summary>
    Friend Class delta3100to51010

    Public Function NumOperations() As Short

        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "3.1.0.0-5.1.0.10"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 5

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 1

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 0

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 10

    End Function

    Public Function StartsWithMajorVersion() As Integer

        StartsWithMajorVersion = 3

    End Function

    Public Function StartsWithMinorVersion() As Integer

        StartsWithMinorVersion = 1

    End Function

    Public Function StartsWithDatabaseVersion() As Integer

        StartsWithDatabaseVersion = 0

    End Function

    Public Function StartsWithBuildID() As Integer

        StartsWithBuildID = 0

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleError

        ' Each statement has no WHERE clause, so it sets the column in every MaintenanceAVDAP row;
        ' together they turn auto reboot off, set its time to '00:00' and clear all seven
        ' weekdays.
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_enable_flag] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_time] = '00:00'")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_sunday] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_monday] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_tuesday] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_wednesday] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_thursday] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_friday] = False")
        m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_saturday] = False")

        ' The nine updates count as the single progress step reported by NumOperations.
        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta3100to51010"

        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
    Friend Class delta31218

    Public Function NumOperations() As Short

        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "3.1.2.18"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 3

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 1

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 2

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 18

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        Dim nSIPPeers As Short
        Dim rsMetaDatabase As Microsoft.Office.Interop.Access.Dao.Recordset

        On Error GoTo HandleError

        ' Reads the first MetaDatabase row; with no rows, reading the field raises an error that
        ' goes to HandleError.
        rsMetaDatabase = dbTgt.OpenRecordset("MetaDatabase")

        ' Only a stored value of exactly 250 is changed. For example, with 250 and CPU type 879
        ' the update sets 50; type 878 gives 25; any other type gives 100; any other stored value
        ' is left as it is.
        If rsMetaDatabase.Fields("sip_peer_trunks").Value = 250 Then
            If m_nTargetCPUType = 878 Then
                nSIPPeers = 25
            ElseIf m_nTargetCPUType = 879 Then
                nSIPPeers = 50
            Else
                nSIPPeers = 100
            End If
            ' The UPDATE has no WHERE clause, so it writes the new count to every MetaDatabase
            ' row, not just the one checked.
            m_dbTarget.Execute("UPDATE [MetaDatabase] SET [sip_peer_trunks] = " & nSIPPeers)
        End If
        rsMetaDatabase.Close()
        rsMetaDatabase = Nothing

        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta31218"

        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
    Friend Class delta3125

    Public Function NumOperations() As Short

        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "3.1.2.5"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 3

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 1

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 2

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 5

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        Dim rsCPIPPorts As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsIPSSettings As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String
        Dim strHostname As String
        Dim strIPSHostname As String

        On Error GoTo HandleError

        strSQL = "SELECT CpcIPPorts.* FROM CpcIPPorts"
        ' Only the first CpcIPPorts row is handled; after the step its current_hostname equals its
        ' hostname.
        rsCPIPPorts = dbTgt.OpenRecordset(strSQL)
        If Not rsCPIPPorts.EOF Then

            rsCPIPPorts.Edit()
            strHostname = rsCPIPPorts.Fields("[hostname]").Value
            If rsCPIPPorts.Fields("[current_hostname]").Value <> strHostname Then
                rsCPIPPorts.Fields("[current_hostname]").Value = strHostname
            End If
            rsCPIPPorts.Update()

        End If

        strSQL = "SELECT IPSSettings.* FROM IPSSettings"
        rsIPSSettings = dbTgt.OpenRecordset(strSQL)
        ' Same copy for the first IPSSettings row, from ips_hostname to current_ips_hostname; an
        ' empty table is skipped.
        If Not rsIPSSettings.EOF Then
            rsIPSSettings.Edit()

            strIPSHostname = rsIPSSettings.Fields("[ips_hostname]").Value
            If rsIPSSettings.Fields("[current_ips_hostname]").Value <> strIPSHostname Then
                rsIPSSettings.Fields("[current_ips_hostname]").Value = strIPSHostname
            End If
            rsIPSSettings.Update()

        End If

        ' Both recordsets are closed only after both copies are done.
        rsIPSSettings.Close()
        rsCPIPPorts.Close()

        rsIPSSettings = Nothing
        rsCPIPPorts = Nothing

        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta3125"

        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
    Friend Class delta32211

    Public Function NumOperations() As Short

        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "3.2.2.11"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 3

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 2

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 11

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        Dim nDeviceIDWink As Short
        Dim nDeviceIDFlash As Short
        Dim nDeviceIDTempo As Short
        Dim nDeviceIDCallBack As Short

        ' These values are FeatureCodes.logical_number_id keys; each one is looked up below to
        ' find its device_id.
        Const CALL_BACK As Short = 36
        Const WINK As Short = 47
        Const FLASH As Short = 62
        Const TEMPO As Short = 71

        Dim nOrder As Short
        Dim rsGetDeviceID As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsKeyMap As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String

        On Error GoTo HandleError

        ' Each lookup takes the device_id of the first matching row; when no row matches, the
        ' variable stays 0 and that 0 is later written as field_device_id.
        strSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & CALL_BACK
        rsGetDeviceID = dbTgt.OpenRecordset(strSQL)
        If Not rsGetDeviceID.EOF Then
            nDeviceIDCallBack = rsGetDeviceID.Fields("device_id").Value
        End If
        rsGetDeviceID.Close()
        rsGetDeviceID = Nothing

        strSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & TEMPO
        rsGetDeviceID = dbTgt.OpenRecordset(strSQL)
        If Not rsGetDeviceID.EOF Then
            nDeviceIDTempo = rsGetDeviceID.Fields("device_id").Value
        End If
        rsGetDeviceID.Close()
        rsGetDeviceID = Nothing

        strSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & WINK
        rsGetDeviceID = dbTgt.OpenRecordset(strSQL)
        If Not rsGetDeviceID.EOF Then
            nDeviceIDWink = rsGetDeviceID.Fields("device_id").Value
        End If
        rsGetDeviceID.Close()
        rsGetDeviceID = Nothing

        strSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE FeatureCodes.logical_number_id = " & FLASH
        rsGetDeviceID = dbTgt.OpenRecordset(strSQL)
        If Not rsGetDeviceID.EOF Then
            nDeviceIDFlash = rsGetDeviceID.Fields("device_id").Value
        End If
        rsGetDeviceID.Close()
        rsGetDeviceID = Nothing

        ' Every KeysetKeyMapKeys row is visited; only rows with order 113 through 118 are changed.
        rsKeyMap = dbTgt.OpenRecordset("KeysetKeyMapKeys")
        Do Until rsKeyMap.EOF
            ' Edit is called for every row, but Update only runs for the six listed orders; for
            ' other rows, DAO drops the pending edit on MoveNext, so they stay unchanged.
            rsKeyMap.Edit()
            'Change any G3-Flash keys into Flash keys
            nOrder = CShort(rsKeyMap.Fields("order").Value)
            ' Orders 113 and 115 get fixed type_id values with device 1, while 114, 116, 117 and
            ' 118 get type_id 6 with the looked-up device; for example, order 116 becomes type 6,
            ' value 0, with the device_id found for logical number 71.
            If nOrder = 113 Then
                rsKeyMap.Fields("type_id").Value = 122
                rsKeyMap.Fields("field_value").Value = 0
                rsKeyMap.Fields("field_device_id").Value = 1
                rsKeyMap.Update()
            ElseIf nOrder = 114 Then
                rsKeyMap.Fields("type_id").Value = 6
                rsKeyMap.Fields("field_value").Value = 0
                rsKeyMap.Fields("field_device_id").Value = nDeviceIDCallBack
                rsKeyMap.Update()
            ElseIf nOrder = 115 Then
                rsKeyMap.Fields("type_id").Value = 102
                rsKeyMap.Fields("field_value").Value = 0
                rsKeyMap.Fields("field_device_id").Value = 1
                rsKeyMap.Update()
            ElseIf nOrder = 116 Then
                rsKeyMap.Fields("type_id").Value = 6
                rsKeyMap.Fields("field_value").Value = 0
                rsKeyMap.Fields("field_device_id").Value = nDeviceIDTempo
                rsKeyMap.Update()
            ElseIf nOrder = 117 Then
                rsKeyMap.Fields("type_id").Value = 6
                rsKeyMap.Fields("field_value").Value = 0
                rsKeyMap.Fields("field_device_id").Value = nDeviceIDWink
                rsKeyMap.Update()
            ElseIf nOrder = 118 Then
                rsKeyMap.Fields("type_id").Value = 6
                rsKeyMap.Fields("field_value").Value = 0
                rsKeyMap.Fields("field_device_id").Value = nDeviceIDFlash
                rsKeyMap.Update()
            End If
            rsKeyMap.MoveNext()
        Loop
        rsKeyMap.Close()
        rsKeyMap = Nothing

        ' The whole key map rewrite counts as this class's single progress step.
        frController.IncrementProgress()

L0:
        Exit Sub

HandleError:
        Const strProcName As String = "delta32211"

        If HandleException(strProcName) Then
            Resume
        End If
        Resume L0

    End Sub

End Class
