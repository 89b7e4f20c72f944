''' <summary>
''' Adds the CPU's built-in devices to the target database, then points audio board references at
''' board 8. A modem device is built only when the Modems table is empty, along with rows in
''' PhysicalDevices, Stations and the station detail tables. An IP port device with its CpcIPPorts
''' row is added in every case. Both devices use the board_id found in slot 8 and differ by Port (2
''' for the modem, 3 for the IP port). Progress advances seven times, once after each stage, which
''' matches GetOperations.
''' </summary>
Class actCPUDevices

    Sub Convert()
        Dim nDevID As Integer
        Dim nModemID As Integer
        Dim nTGID As Integer
        Dim nCardType As Short

        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset

        Dim rsBoards As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsDevs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsStations As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsModems As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsTGs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim keyNum As Short

        Dim strStationExt As String
        Dim nTypeID As Short

        ' First do the Port devices for the CPU

        rsBoards = m_dbTarget.OpenRecordset("SELECT * FROM [Boards] WHERE [slot_number] = 8")
        ' Takes board_id from the first Boards row in slot 8, so a board must already occupy slot
        ' 8. The value is reused for both PhysicalDevices rows below.
        nCardType = CShort(rsBoards.Fields("board_id").Value)
        rsBoards.Close()
        frMain.IncrementProgress()
        rsDevs = m_dbTarget.OpenRecordset("Devices")
        rsModems = m_dbTarget.OpenRecordset("PhysicalDevices")
        ' rsTGs first holds the Modems table. If that table is empty (EOF right after opening), no
        ' modem exists yet and one is built.
        rsTGs = m_dbTarget.OpenRecordset("Modems")
        If rsTGs.EOF Then
            strStationExt = GetFirstValidExtension("1500", 721)
            ' Any result other than the literal "1500" is replaced by the next extension from
            ' GetNextPExtension, so the modem gets either 1500 or that value.
            If strStationExt <> "1500" Then
                strStationExt = GetNextPExtension(m_dbTarget)
            End If
            rsDevs.AddNew()
            rsDevs.Fields("extension").Value = strStationExt
            rsDevs.Fields("device_type").Value = DEVICE_TYPE_MODEM
            rsDevs.Fields("node_id").Value = m_nLocalNodeID
            ' The new device_id is read between AddNew and Update, while the new record is still
            ' current. After Update the recordset no longer points at it. This id keys every
            ' related row added below.
            nDevID = CInt(rsDevs.Fields("device_id").Value)
            rsDevs.Update()
            rsModems.AddNew()
            rsModems.Fields("device_id").Value = nDevID
            rsModems.Fields("board_id").Value = nCardType
            rsModems.Fields("Port").Value = 2
            rsModems.Fields("Circuit").Value = 1
            rsModems.Update()
            rsTGs.AddNew()
            rsTGs.Fields("device_id").Value = nDevID
            rsTGs.Update()

            rsTGs.Close()
            rsTGs = m_dbTarget.OpenRecordset("TrunkGroups")
            ' The first trunk group's device_id becomes both the outgoing and the emergency
            ' device. With no trunk groups, nTGID keeps its default of 0.
            If Not rsTGs.EOF Then nTGID = CInt(rsTGs.Fields("device_id").Value)
            rsStations = m_dbTarget.OpenRecordset("Stations")
            rsStations.AddNew()
            rsStations.Fields("device_id").Value = nDevID
            rsStations.Fields("outgoing_device_id").Value = nTGID
            rsStations.Fields("emergency_device_id").Value = nTGID
            rsStations.Update()

            '   also add rows to these related tables
            rsStations.Close()
            rsStations = m_dbTarget.OpenRecordset("StationForwardInformation")
            rsStations.AddNew()
            rsStations.Fields("device_id").Value = nDevID
            rsStations.Update()
            rsStations.Close()
            rsStations = m_dbTarget.OpenRecordset("StationProgrammableKeys")
            ' Nine programmable-key rows are seeded for the new device, numbered 1 to 9 and all
            ' with the same type.
            For keyNum = 1 To 9
                rsStations.AddNew()
                rsStations.Fields("device_id").Value = nDevID
                rsStations.Fields("station_programmable_key_id").Value = keyNum
                rsStations.Fields("type_id").Value = 101
                rsStations.Update()
            Next

            rsStations.Close()
            rsStations = m_dbTarget.OpenRecordset("StationSpeedDialNumbers")
            ' Ten speed-dial slots, ids 1 to 10, are created with only the device link set.
            For keyNum = 1 To 10
                rsStations.AddNew()
                rsStations.Fields("device_id").Value = nDevID
                rsStations.Fields("station_speed_dial_number_id").Value = keyNum
                rsStations.Update()
            Next

            rsStations.Close()
            rsStations = m_dbTarget.OpenRecordset("SingleLines")
            rsStations.AddNew()
            rsStations.Fields("device_id").Value = nDevID
            rsStations.Update()
            rsStations.Close()

            ' The log line is written only when a log file name is set.
            If m_strLogFile <> "" Then m_ioLogFile.WriteLine("    Created Modem (x" & strStationExt & ")")

            ' InStr returns the position of "#", or 0 if there is none. Any nonzero position
            ' counts as true and triggers the warning that extension 1500 was taken.
            If InStr(strStationExt, "#") Then
                WriteWarningToPipeAndLog("The default modem extension (1500) is in use.&#x0a;Be prepared to provide an extension for the modem when you start up DB Programming for the first time.")
            End If

        End If


        frMain.IncrementProgress()


        ' Now add the one CPU IP Port Device
        rsDevs.AddNew()
        ' The IP port is added whether or not a modem was just created. Its id is captured before
        ' Update, as for the modem.
        rsDevs.Fields("extension").Value = "PP170"
        rsDevs.Fields("device_type").Value = DEVICE_TYPE_IP_PORT
        rsDevs.Fields("Description").Value = "CS-5000 IP Port"
        rsDevs.Fields("node_id").Value = m_nLocalNodeID

        nDevID = CInt(rsDevs.Fields("device_id").Value)
        rsDevs.Update()

        rsModems.AddNew()
        rsModems.Fields("device_id").Value = nDevID
        rsModems.Fields("board_id").Value = nCardType
        ' Port 3 on the slot-8 board, next to the modem's Port 2.
        rsModems.Fields("Port").Value = 3
        rsModems.Fields("Circuit").Value = 1
        rsModems.Update()

        '   also add rows to these related tables
        rsTemp = m_dbTarget.OpenRecordset("CpcIPPorts")
        rsTemp.AddNew()
        rsTemp.Fields("device_id").Value = nDevID
        rsTemp.Update()

        ' Do this once for the whole system - not each slot!
        Call WriteWarningToPipeAndLog("IP Settings have been defaulted. These will need to be programmed right away, using DB Programming.")

        frMain.IncrementProgress()


        'Reset the Feature Board to the board on which Music is now placed.
        m_dbTarget.Execute("Update [TrunkGroups] Set [music_on_hold_board_id] = 8")
        'Reset the transfer and transfer recall boards
        m_dbTarget.Execute("Update [TrunkGroups] Set [audio_on_transfer_board_id] = 8")
        ' Like the music-on-hold column above, these columns are set to the literal board 8 on
        ' every row, not to nCardType.
        m_dbTarget.Execute("Update [TrunkGroups] Set [audio_on_transfer_hold_board_id] = 8")
        m_dbTarget.Execute("Update [TrunkGroups] Set [audio_on_transfer_to_hold_board_id] = 8")

        frMain.IncrementProgress()

        ' None of these updates has a WHERE clause, so every row of each table gets board 8 in
        ' each listed column.
        m_dbTarget.Execute("Update [Stations] Set [afc_camped_on_to_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [Stations] Set [afc_holding_for_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [Stations] Set [afc_ringing_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [COTrunkGroups] Set [afc_camped_on_to_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [Applications] Set [afc_camped_on_to_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [Applications] Set [afc_holding_for_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [Applications] Set [afc_ringing_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [RouteGroups] Set [afc_camped_on_to_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [Nodes] Set [afc_camped_on_to_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [HuntGroups] Set [afc_camped_on_to_this_dev_board_id] = 8")
        m_dbTarget.Execute("Update [HuntGroups] Set [afc_ringing_this_dev_board_id] = 8")
        ' MusicOnHoldProfiles is updated only when the target's major version is 3 or later.
        If m_majorTgtVersion >= 3 Then
            m_dbTarget.Execute("Update [MusicOnHoldProfiles] Set [music_on_hold_board_id] = 8")
        End If
        frMain.IncrementProgress()


        ' Setup the new IPSS Setting table
        rsTemp.Close()
        ' rsTemp held CpcIPPorts until the Close above. IPSSettings gets one row with only
        ' ips_setting_id = 1 set.
        rsTemp = m_dbTarget.OpenRecordset("IPSSettings")
        rsTemp.AddNew()
        rsTemp.Fields("ips_setting_id").Value = 1
        rsTemp.Update()
        rsTemp.Close()

        frMain.IncrementProgress()


        ' Do the IPChannelAllocations table
        TransferTableData(m_dbDefault, "IPChannelAllocations", m_dbTarget, "IPChannelAllocations", "ip_channel_allocation_id", False, 0, True, False)

        frMain.IncrementProgress()

        rsDevs.Close()
        rsModems.Close()
        ' rsTGs is closed here whatever table it last held: Modems when a modem already existed,
        ' TrunkGroups when one was just created.
        rsTGs.Close()

    End Sub

    Function GetOperations() As Short
        ' Seven matches the IncrementProgress calls in Convert.
        GetOperations = 7
    End Function

End Class
