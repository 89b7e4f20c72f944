Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Tasks
Imports Xunit

''' <summary>
''' A site of the other platform (tests/data/elderix.sql) converted with
''' hardware value 1 as the product runs it (ConversionTests' helpers), the test laying the old
''' hardware out on the frConfigure screen as a user does, with xdotool on an X display of the
''' conversion's own that the 924 x 495 screen fits on (xvfb-run's is too small).
''' </summary>
Public Class ElderixConversionTests
    ''' <summary>
    ''' The frConfigure window, its places measured at 924 x 495 and scaled to its size: the rows of
    ''' both trees (16 apart), the texts, plus signs and buttons, and the items of a context menu.
    ''' </summary>
    Private Class Screen
        Private ReadOnly m_nLeft, m_nTop As Integer
        Private ReadOnly m_dX, m_dY As Double

        Public Sub New()
            Dim strWindow As String = Run("timeout", "60 xdotool search --sync --onlyvisible --name ""Elderix to 5000 CP Conversion""").Split(ControlChars.Lf)(0)
            Dim strGeometry As String = Run("xdotool", "getwindowgeometry " & strWindow)
            Dim pos As Match = Regex.Match(strGeometry, "Position: (\d+),(\d+).*Geometry: (\d+)x(\d+)", RegexOptions.Singleline)
            m_nLeft = CInt(pos.Groups(1).Value)
            m_nTop = CInt(pos.Groups(2).Value)
            m_dX = CInt(pos.Groups(3).Value) / 924
            m_dY = CInt(pos.Groups(4).Value) / 495
        End Sub

        Private Function At(ByVal x As Integer, ByVal y As Integer) As String
            Return CInt(m_nLeft + x * m_dX) & " " & CInt(m_nTop + y * m_dY)
        End Function

        Private Shared Function Row(ByVal nRow As Integer) As Integer
            Return 53 + 16 * nRow
        End Function

        Private Sub Mouse(ByVal strArgs As String, Optional ByVal nWait As Integer = 800)
            Run("xdotool", strArgs)
            Thread.Sleep(nWait)
        End Sub

        ''' <summary>Drags a node of the Elderix tree (or of the 5000 CP tree) onto a node of the 5000 CP tree.</summary>
        Public Sub Drag(ByVal nFromRow As Integer, ByVal nToRow As Integer, Optional ByVal bFromIT5K As Boolean = False)
            Dim x0 As Integer = If(bFromIT5K, 626, 140)
            Mouse("mousemove " & At(x0, Row(nFromRow)) & " mousedown 1", 300)
            For i = 1 To 6
                Mouse("mousemove " & At(x0 + (626 - x0) * i \ 6, Row(nFromRow) + (Row(nToRow) - Row(nFromRow)) * i \ 6), 150)
            Next
            Mouse("mouseup 1", 1200)
        End Sub

        ''' <summary>Right-clicks a node of the 5000 CP tree and clicks the item of its menu (0 the first).</summary>
        Public Sub Menu(ByVal nRow As Integer, ByVal nItem As Integer)
            Mouse("mousemove " & At(626, Row(nRow)) & " click 3")
            Mouse("mousemove " & At(686, Row(nRow) + 12 + 22 * nItem) & " click 1")
        End Sub

        Public Sub Click(ByVal nRow As Integer, Optional ByVal nButton As Integer = 1)
            Mouse("mousemove " & At(626, Row(nRow)) & " click " & nButton)
        End Sub

        ''' <summary>Opens a node of the first level of a tree by its plus sign.</summary>
        Public Sub Expand(ByVal nRow As Integer, ByVal bIT5K As Boolean)
            Mouse("mousemove " & At(If(bIT5K, 508, 46), Row(nRow)) & " click 1")
        End Sub

        Public Sub Button(ByVal strName As String)
            Mouse("mousemove " & At({57, 661, 767, 863}(Array.IndexOf({"Help", "Clear", "Finish", "Cancel"}, strName)), 477) & " click 1")
        End Sub
    End Class

    ''' <summary>Answers Yes (the default button) to the message box of that title.</summary>
    Private Shared Sub Answer(ByVal strTitle As String)
        Run("timeout", "30 xdotool search --sync --onlyvisible --name """ & strTitle & """")
        Run("xdotool", "key Return")
        Thread.Sleep(800)
    End Sub

    ''' <summary>
    ''' Converts the source with hardware value 1 (or strHardware) on a new display while the user's part is
    ''' played here: strBox answered, the layout laid out once the screen is up, then Finish and its
    ''' confirmation. Returns the frames.
    ''' </summary>
    Private Function Convert(ByVal strSite As String, ByVal layout As Action(Of Screen), Optional ByVal strBox As String = Nothing, Optional ByVal bFinish As Boolean = True, Optional ByVal strHardware As String = "1") As List(Of String)
        Dim xvfb As Process = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -screen 0 1280x1024x24") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strOldDisplay As String = Environment.GetEnvironmentVariable("DISPLAY")
        Environment.SetEnvironmentVariable("DISPLAY", ":" & xvfb.StandardOutput.ReadLine())
        Try
            Dim conversion As Task(Of List(Of String)) = Task.Run(Function() ConversionTests.Convert(strSite, strHardware))
            If strBox IsNot Nothing Then Answer(strBox)
            Dim s As New Screen()
            layout(s)
            If bFinish Then
                s.Button("Finish")
                Answer("Confirm Conversion")
            End If
            Assert.True(conversion.Wait(TimeSpan.FromMinutes(5)), "the conversion did not end")
            Return conversion.Result
        Finally
            Environment.SetEnvironmentVariable("DISPLAY", strOldDisplay)
            xvfb.Kill()
        End Try
    End Function

    ''' <summary>Extension, slot, port and circuit of every device on a board.</summary>
    Private Const Places As String = "SELECT d.extension, b.slot_number, p.port, p.circuit FROM PhysicalDevices p JOIN Devices d ON d.device_id = p.device_id JOIN Boards b ON b.board_id = p.board_id ORDER BY 2, 3, 4"

    <Fact>
    Public Sub ConvertsTheOtherPlatformToTheLayoutLaidOutOnTheScreen()
        Dim strSite As String = ConversionTests.NewSource("elderix.sql")
        ' Each card in turn, always the first row of the sorted Elderix tree, onto a place of the
        ' 5000 CP; collapsed cards leave the places where they are, except the T1 card's port.
        Dim frames As List(Of String) = Convert(strSite,
            Sub(s)
                s.Drag(1, 7)   ' digital keyset card onto DEI #1 Bay 1
                s.Drag(1, 6)   ' single line card onto the Single Line Ports
                s.Drag(1, 5)   ' loop start card onto the Loop Start Ports
                s.Drag(1, 2)   ' T1 card onto Bay 2, which gets a T1/E1/PRI module
            End Sub)
        Assert.Equal("DONE ", frames.Last())

        ' The analysis named each device at its Elderix address; the log shows where it went.
        Dim strLog As String = File.ReadAllText(Path.Combine(Path.GetDirectoryName(strSite), "convert.log"))
        Assert.Contains("01:04.01  (01:01.01)  Digital Telephone  x1100/Ann", strLog)
        Assert.Contains("01:02.01.02  (01:04.01.02)  OPX  x4001", strLog)

        ' Each card's board took its place's slot and module type; the IP resource card's
        ' connection, excluded, and the options card went, slot 7 holds the IP devices' board.
        Assert.Equal({"1|262", "2|1006", "3|262", "4|255", "5|262", "6|262", "7|845", "10|885", "11|998"},
                     Rows(strSite, "SELECT slot_number, type_id FROM Boards WHERE slot_number <= 11 AND slot_number <> 8 AND slot_number <> 9 ORDER BY 1"))
        Assert.Equal({"4000|2|1|1", "4001|2|1|2", "1100|4|1|1", "1101|4|2|1", "1102|4|3|1", "P6001|7|1|1", "PP100|8|1|1", "1500|8|2|1", "PP170|8|3|1",
                      "3000|10|1|1", "3001|10|2|1", "2000|11|1|1", "2001|11|2|1"}, Rows(strSite, Places))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM Devices WHERE device_id IN (31, 37)"))

        ' What the act* steps wrote: licence, ring threshold, LS/GS timers, echo levels and DTMF,
        ' line build-out of the moved T1 port, reports, the keyset's desktop interface, list name,
        ' voice mail, the CPU's modem, IP port and audio boards.
        Assert.Equal("25|256|5|3747|0|4|0123|5", Scalar(strSite,
            "SELECT s.cat_A_endpoints, s.max_devices, f.all_ring_hg_setup_request_priority_threshold, t.lsgs_caller_id_relay_hold_timer, t.lsgs_caller_id_ring_idle_timer, t.lsgs_trunk_ring_detection_timer," &
            " (SELECT group_concat(echo_suppression_sensitivity_level, '') FROM IPCallConfigurations), c.dtmf_encoding_setting FROM SoftwareLicenseInfo s, Flags f, TimersAndLimits t, CallConfigurationsIP c"))
        Assert.Equal("0|559,559|0|0|All IP/Dgtl Endpts", Scalar(strSite,
            "SELECT (SELECT line_build_out_id FROM T1E1Ports p JOIN Boards b ON b.board_id = p.board_id WHERE b.slot_number = 2), (SELECT group_concat(report_type_id) FROM Reports)," &
            " (SELECT count(*) FROM ReportT1Cards), (SELECT attached_device_type_id FROM Keysets WHERE device_id = 20), (SELECT description FROM Devices WHERE device_id = 36)"))
        Assert.Equal("5|0|0|True|721|722|8", Scalar(strSite,
            "SELECT a.voice_mail_type, i.email_system, m.email_gateway_type_id, m.initialized_flag, (SELECT device_type FROM Devices WHERE extension = '1500')," &
            " (SELECT device_type FROM Devices WHERE extension = 'PP170'), (SELECT music_on_hold_board_id FROM TrunkGroups) FROM AVDAP a, AVDAPInformation i, LocalMailboxes m"))
        ' actVersion made the source 2.0.10.386, so every delta after it ran.
        Assert.Contains("STATUS Applying deltas... 2.1.0.7", frames)
    End Sub

    <Fact>
    Public Sub EditsOnTheScreenAreApplied()
        Dim strSite As String = ConversionTests.NewSource("elderix.sql")
        Dim frames As List(Of String) = Convert(strSite,
            Sub(s)
                s.Menu(2, 5)                        ' Bay 2: install a T1/E1/PRI module (its port: row 3)
                s.Menu(3, 1)                        ' equip the port as T1/PRI
                s.Menu(3, 0)                        ' unequip it
                Answer("Confirm Port Unequip")
                s.Menu(2, 1)                        ' change the module to a dual one (ports: rows 3, 4)
                s.Drag(4, 2)                        ' T1 card onto the module: its first open port
                s.Drag(3, 5, True)                  ' that port onto Bay 3, which gets a module (port: row 6)
                s.Click(5)                          ' a click on a module starts a drag that ends where it began
                s.Menu(2, 1)                        ' Bay 2 back to a single port
                s.Menu(2, 0)                        ' and uninstalled (Bay 3: row 3, IP Devices: row 5)
                Answer("Confirm Module Uninstall")
                s.Drag(1, 5)                        ' keyset card onto the IP devices; x1101 has a DSS
                Answer("Confirm IP Device Conversion")
                s.Expand(5, True)                   ' IP devices x5000, x5001, x1100, x1101, x1102: rows 6-10
                s.Menu(8, 1)                        ' x1100 to an IP softphone
                s.Menu(9, 2)                        ' x1101 to a 52xx/53xx
                s.Menu(10, 0)                       ' x1102 deleted
                Answer("Confirm Device Delete")
                s.Menu(1, 2)                        ' Bay 1: a loop start module - 2
                s.Menu(1, 1)                        ' changed to one of 4 ports
                s.Expand(2, False)                  ' loop start card: x3000, x3001 in rows 3, 4
                s.Drag(3, 1)                        ' each onto Bay 1's next open port (Bay 1 opens: rows 2-5)
                s.Drag(3, 1)
                s.Drag(1, 15)                       ' single line card onto the Single Line Ports
            End Sub)
        Assert.Equal("DONE ", frames.Last())

        Assert.Equal({"1|885", "2|262", "3|1006"}, Rows(strSite, "SELECT slot_number, type_id FROM Boards WHERE slot_number <= 3 ORDER BY 1"))
        Assert.Equal({"3000|1|1|1", "3001|1|2|1", "4000|3|1|1", "4001|3|1|2", "P6001|7|1|1", "PP100|8|1|1", "1500|8|2|1", "PP170|8|3|1", "2000|11|1|1", "2001|11|2|1"},
                     Rows(strSite, Places))
        ' The moved port is a T1 port of Bay 3's module, with the T1 card's line settings.
        Assert.Equal("1|1043|2|0", Scalar(strSite, "SELECT f.port, f.port_type_id, f.port_enum, t.line_build_out_id FROM PortFolders f JOIN Boards b ON b.board_id = f.board_id JOIN T1E1Ports t ON t.board_id = f.board_id AND t.port = f.port WHERE b.slot_number = 3"))
        ' The keysets became an IP softphone and a 52xx/53xx with its defaults, the third went.
        Assert.Equal({"20|890|0|3", "21|1058|2052|3"}, Rows(strSite,
            "SELECT d.device_id, d.device_type, k.ic_volume, i.network_group_device_id FROM Devices d JOIN Keysets k ON k.device_id = d.device_id JOIN IPDevices i ON i.device_id = d.device_id WHERE d.device_id BETWEEN 20 AND 22"))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM Devices WHERE device_id = 22"))
        Assert.Contains(frames, Function(f) f.StartsWith("WARNING At least one device has been converted to IP."))
    End Sub

    <Fact>
    Public Sub ChannelLimitModuleLimitsAndClear()
        ' 76 IP phones: the analysis leaves the last one unused and says so.
        Dim strSite As String = ConversionTests.NewSource("elderix.sql elderix-full.sql")
        Dim frames As List(Of String) = Convert(strSite,
            Sub(s)
                s.Menu(1, 4)                        ' Bay 1: the one single line module - 4 allowed
                s.Drag(1, 7)                        ' keyset card onto DEI #1 Bay 1
                s.Button("Clear")                   ' undoes both and analyses again
                Answer("Confirm Clear")
                Answer("Exceeded 5000 CP IP Device Limit")
                s.Menu(3, 4)                        ' so Bay 3 can take the module - 4 now
                s.Menu(2, 4)                        ' but Bay 2 then cannot: the item is disabled
                s.Click(2, 3)                       ' (closes that menu)
                s.Drag(1, 4)                        ' the IP devices are full: the keyset card stays
                s.Menu(1, 5)                        ' Bay 1: a T1/E1/PRI module
                s.Menu(1, 1)                        ' changed to the dual one
            End Sub, "Exceeded 5000 CP IP Device Limit")
        Assert.Equal("DONE ", frames.Last())

        Assert.Equal({"1|1007", "2|262", "3|998", "4|262"}, Rows(strSite, "SELECT slot_number, type_id FROM Boards WHERE slot_number <= 4 ORDER BY 1"))
        Assert.Equal({"1", "2"}, Rows(strSite, "SELECT f.port FROM PortFolders f JOIN Boards b ON b.board_id = f.board_id WHERE b.slot_number = 1 ORDER BY 1"))
        ' 75 IP phones kept, off their board; the unused one and the keysets left in the Elderix
        ' view were deleted.
        Assert.Equal("75|0", Scalar(strSite, "SELECT count(*), (SELECT count(*) FROM PhysicalDevices p JOIN Devices d ON d.device_id = p.device_id WHERE d.device_type = 741) FROM Devices WHERE device_type = 741"))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM Devices WHERE device_id IN (20, 21, 22) OR extension = '6073'"))
    End Sub

    <Fact>
    Public Sub UpgradesToTheHxControllerAndDeletesTheCardsLeftBehind()
        ' Hardware value 11: the layout, then the 5400-to-5600 and 5000 CP HX steps.
        Dim strSite As String = ConversionTests.NewSource("elderix.sql")
        Dim frames As List(Of String) = Convert(strSite, Sub(s) s.Drag(2, 7), strHardware:="11")   ' single line card onto the Single Line Ports
        Assert.Equal("DONE ", frames.Last())
        Assert.Contains("STATUS Upgrading to 5000 CP HX Controller...", frames)

        ' The HX CPU in slot 8 with its IP module in slot 9; the single line card on its ports;
        ' the cards left in the Elderix view went with their devices.
        Assert.Equal({"7|845", "8|1270", "9|845"}, Rows(strSite, "SELECT slot_number, type_id FROM Boards WHERE slot_number BETWEEN 7 AND 9 ORDER BY 1"))
        Assert.Equal({"P6001|7|1|1", "PP100|8|1|1", "1500|8|2|1", "PP170|8|3|1", "P6002|9|1|1", "2000|11|1|1", "2001|11|2|1"}, Rows(strSite, Places))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM Devices WHERE device_id IN (20, 21, 22, 25, 26, 27, 28, 31)"))
        ' The 5400-to-5600 step's floors.
        Assert.Equal("30|6", Scalar(strSite, "SELECT f.all_ring_hg_setup_request_priority_threshold, c.ip_networking_channels FROM Flags f, IPChannelAllocations c"))
    End Sub

    <Fact>
    Public Sub NewDevicesTakeAnExtensionThatClashesWithNone()
        ' No device left in the modem's e-space, and a mailbox at 34, the start of feature codes
        ' 342 to 348 that the deltas add.
        Dim strSite As String = ConversionTests.NewSource("elderix.sql", "UPDATE Devices SET extension = '34' WHERE extension = '7000';" &
            " DELETE FROM Devices WHERE device_type IN (129, 131, 133, 138, 741, 1107); DELETE FROM Stations WHERE device_id IN (11, 29, 30)")
        Dim frames As List(Of String) = Convert(strSite, Sub(s) Exit Sub)   ' every card left in the Elderix view
        Assert.Equal("DONE ", frames.Last())
        Assert.Equal("721", Scalar(strSite, "SELECT device_type FROM Devices WHERE extension = '1500'"))
        Assert.Equal("0|5", Scalar(strSite, "SELECT (SELECT count(*) FROM Devices WHERE extension LIKE '34_'), (SELECT count(*) FROM Devices WHERE extension LIKE 'P#%')"))
    End Sub

    <Fact>
    Public Sub CancelEndsWithExitAndHelpNeedsShell32()
        Dim frames As List(Of String) = Convert(ConversionTests.NewSource("elderix.sql"),
            Sub(s)
                s.Button("Cancel")
                Answer("Cancel 5000 CP Database Conversion")
            End Sub, bFinish:=False)
        Assert.Equal("EXIT ", frames.Last())
        Assert.DoesNotContain("STATUS Transferring data...", frames)

        ' Help opens its file through shell32's ShellExecuteA, which Mono lacks: the error ends
        ' the program before it reports anything more.
        frames = Convert(ConversionTests.NewSource("elderix.sql"), Sub(s) s.Button("Help"), bFinish:=False)
        Assert.Contains(frames, Function(f) f.StartsWith("System.DllNotFoundException: shell32"))
        Assert.Equal("DraleLio ended with no frame (exit code 0)", frames.Last())
    End Sub

End Class
