Imports System.Threading.Tasks
Imports Xunit

''' <summary>
''' The hardware upgrade during the conversion, run as the product runs it
''' (ConversionTests' helpers) on the test source plus tests/data/cabinet.sql, with the CPU in slot 8
''' that each upgrade path starts from. DraleLio's message boxes are answered as a user answers them.
''' </summary>
Public Class CabinetUpgradeTests

    ''' <summary>The test source with these board types in slots 8 and 9, then the SQL.</summary>
    Private Shared Function Source(ByVal nCPU As Integer, Optional ByVal nSlot9 As Integer = 262, Optional ByVal strSql As String = "") As String
        Return ConversionTests.NewSource("cabinet.sql", "UPDATE Boards SET type_id = " & nCPU & " WHERE slot_number = 8; UPDATE Boards SET type_id = " & nSlot9 & " WHERE slot_number = 9; " & strSql)
    End Function

    ''' <summary>
    ''' Converts with the hardware upgrade value and returns the frames; meanwhile each message box
    ''' DraleLio shows is answered in turn with the keys given for it (Return: the first button, Tab
    ''' Return: the second). Frames come through the pipe in batches, so the boxes are not awaited
    ''' by frame.
    ''' </summary>
    Private Shared Function Upgrade(ByVal strSite As String, ByVal nHardware As Integer, ByVal ParamArray answers() As String) As List(Of String)
        Dim answering As Task = Task.Run(
            Sub()
                Dim answered As New List(Of String)
                For Each strKeys As String In answers
                    Dim strBox As String = Nothing
                    ' A box's window counts once it has stayed for a moment: Windows Forms may
                    ' recreate a window while it opens.
                    While strBox Is Nothing
                        Run("timeout", "60 xdotool search --sync --onlyvisible --name ""^DraleLio$""")
                        Dim strSeen As String = Boxes().FirstOrDefault(Function(s) Not answered.Contains(s))
                        Threading.Thread.Sleep(500)
                        If Boxes().Contains(strSeen) Then strBox = strSeen
                    End While
                    ' Keys that reach a box before it is ready are lost: they go again while it stays.
                    Do
                        Run("sh", "-c ""xdotool key --window " & strBox & " " & strKeys & "; true""")
                        Threading.Thread.Sleep(1000)
                    Loop While Boxes().Contains(strBox)
                    answered.Add(strBox)
                Next
            End Sub)
        Dim frames As List(Of String) = ConversionTests.Convert(strSite, CStr(nHardware))
        answering.Wait()
        Return frames
    End Function

    ''' <summary>The windows of DraleLio's message boxes on the screen.</summary>
    Private Shared Function Boxes() As String()
        Return Run("sh", "-c ""xdotool search --onlyvisible --name '^DraleLio$'; true""").Split(ControlChars.Lf).Where(Function(s) IsNumeric(s)).ToArray()
    End Function

    Private Shared Function Boards(ByVal strSite As String) As List(Of String)
        Return Rows(strSite, "SELECT * FROM Boards ORDER BY board_id")
    End Function

    <Fact>
    Public Sub UpgradesACS5200ToACS5400()
        Dim strSite As String = Source(878)
        ' Voice mail on SMTP with no hostname: Yes to the hostname IT-5000 (which this path does not use).
        Dim frames As List(Of String) = Upgrade(strSite, 2, "Return")
        Assert.Contains("STATUS Upgrading To Elderix CS-5400...", frames)
        Assert.Equal("DONE ", frames.Last())
        ' The CS-5400 CPU; the empty slot 9 is an IP board with 100 voice channels and an IP device on
        ' the default network group (PP028, device 3).
        Assert.Equal({"8|8|879", "9|9|845"}, Boards(strSite))
        Assert.Equal("9|9|100", Scalar(strSite, "SELECT (SELECT board_id FROM IPBoards), (SELECT board_id FROM T1ISDNBoards), count(*) FROM IPVoiceChannels WHERE board_id = 9"))
        Assert.Equal("P6000|695|Expansion Module|9|1|1|6604|3", Scalar(strSite, "SELECT d.extension, d.device_type, d.description, p.board_id, p.port, p.circuit, c.audio_stream_receive_port, c.network_group_device_id " &
                                                                             "FROM Devices d JOIN PhysicalDevices p ON p.device_id = d.device_id JOIN IPConnections c ON c.device_id = d.device_id"))
        ' The meta database's limits for two cabinets.
        Assert.Equal("175|256", Scalar(strSite, "SELECT ip_voice_channels, station_trunk_devices FROM MetaDatabase"))
    End Sub

    <Fact>
    Public Sub UpgradesACS5200ToACS5600ThroughTheCS5400()
        Dim strSite As String = Source(878)
        ' The processing server's hostname: Yes, IT-5000.
        Dim frames As List(Of String) = Upgrade(strSite, 3, "Return")
        Assert.Contains("STATUS Upgrading To Elderix CS-5600...", frames)
        Assert.Equal({"8|8|990", "9|9|845"}, Boards(strSite))
        ' The IP settings take the IP ports' ports and SSH, the IP ports password and the hostname.
        Assert.Equal("1|4000|8080|True|2222|True|ipsecret|IT-5000", Scalar(strSite, "SELECT ips_setting_id, ips_listening_port, ips_web_listening_port, ips_web_server, ips_ssh_server_port, ips_enable_ssh_server, ips_web_ssh_password, ips_hostname FROM IPSSettings"))
        ' Voice mail OS and type 5 become 6, recording codec 10, hunt group threshold 30, six
        ' networking channels, Level 2 OAI sockets 250 (the source had 100).
        Assert.Equal("6|6|3|10|30|6|250", Scalar(strSite, "SELECT v.os, a.voice_mail_type, i.email_system, i.recording_codec, f.all_ring_hg_setup_request_priority_threshold, c.ip_networking_channels, m.socket_max_level2_oai " &
                                                           "FROM VersionAVDAP v, AVDAP a, AVDAPInformation i, Flags f, IPChannelAllocations c, MetaDatabase m"))
    End Sub

    <Fact>
    Public Sub UpgradesACS5400ToTheCSControllerWithProcessingServerAndExpansionCard()
        Dim strSite As String = Source(879, 845)
        ' The IP ports cannot serve SMTP: No to the hostname, then OK to turn SMTP off.
        Dim frames As List(Of String) = Upgrade(strSite, 7, "Tab Return", "Return")
        Assert.Contains("STATUS Upgrading to 5000 CP CS Controller...", frames)
        ' Through the CS-5600 (voice mail OS 6) to the 5000 CP; the IP board in slot 9 stays as it was.
        Assert.Equal({"8|8|1270", "9|9|845"}, Boards(strSite))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM IPVoiceChannels"))
        Assert.Equal("0|0|True|True", Scalar(strSite, "SELECT chassis_type, power_supply_type, processing_server, processor_expansion_card FROM CPInformation"))
        Assert.Equal("6|0||250", Scalar(strSite, "SELECT v.os, i.email_system, s.ips_hostname, m.uvm_enhanced_email_synchronization_mailbox_limit FROM VersionAVDAP v, AVDAPInformation i, IPSSettings s, MetaDatabaseAVDAP m"))
    End Sub

    <Fact>
    Public Sub UpgradesACS5600ToTheHXController()
        ' A hostname and DHCP serve SMTP, so nothing is asked.
        Dim strSite As String = Source(990, 845, "UPDATE CpcIPPorts SET hostname = 'pbx', ip_address_assignment_dhcp = -1")
        Dim frames As List(Of String) = Upgrade(strSite, 11)
        Assert.Contains("STATUS Upgrading to 5000 CP HX Controller...", frames)
        Assert.Equal("DONE ", frames.Last())
        Assert.Equal({"8|8|1270", "9|9|845"}, Boards(strSite))
        Assert.Equal("1|1|True|True", Scalar(strSite, "SELECT chassis_type, power_supply_type, processing_server, processor_expansion_card FROM CPInformation"))
        Assert.Equal("5|3|250", Scalar(strSite, "SELECT v.os, i.email_system, m.uvm_enhanced_email_synchronization_mailbox_limit FROM VersionAVDAP v, AVDAPInformation i, MetaDatabaseAVDAP m"))
    End Sub

    <Fact>
    Public Sub AnUpgradeTheSourceCannotTakeAsksFirst()
        Const NoVoiceMailQuestion As String = "UPDATE AVDAPInformation SET email_system = 0; "
        ' A CS-5400 cannot take a CS-5400 upgrade: Cancel ends the conversion before it starts.
        Assert.Equal({"STATUS Initializing...", "EXIT "}, Upgrade(Source(879, 845, NoVoiceMailQuestion), 2, "Tab Return"))
        ' A 5000 CP HX with processing server and expansion card takes no further upgrade.
        Dim strSite As String = Source(1270, 845, NoVoiceMailQuestion & "UPDATE CPInformation SET chassis_type = 1, processing_server = -1, processor_expansion_card = -1")
        Assert.Equal({"STATUS Initializing...", "EXIT "}, Upgrade(strSite, 11, "Tab Return"))
        ' A CS-5200 asked for a CS-5200 is converted with no upgrade, and voice mail is not asked about.
        strSite = Source(878)
        Dim frames As List(Of String) = Upgrade(strSite, 1)
        Assert.Equal("DONE ", frames.Last())
        Assert.DoesNotContain(frames, Function(s) s.StartsWith("STATUS Upgrading"))
        Assert.Equal({"8|8|878", "9|9|262"}, Boards(strSite))
    End Sub

    <Fact>
    Public Sub TheProcessingServerIsAlwaysAskedAboutAndCancelEndsTheConversion()
        Dim strSite As String = Source(879, 845, "UPDATE CpcIPPorts SET hostname = 'pbx', ip_address_assignment_dhcp = -1")
        ' No to the hostname, then Cancel rather than turn SMTP off.
        Assert.Equal({"STATUS Initializing...", "EXIT "}, Upgrade(strSite, 3, "Tab Return", "Tab Return"))
    End Sub

End Class
