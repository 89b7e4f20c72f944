Imports System.IO
Imports Xunit

''' <summary>
''' Conversions run as the product runs them: the product stand-in registers the
''' 6.3.9.0 version folder in a private Mono registry and launches DraleLio on a source that
''' tests/data/build-site.sh builds, printing the frames that come through the pipe.
''' </summary>
Public Class ConversionTests

    Private Const Target As String = "6.3.9.0"
    Private Shared ReadOnly s_strRegistry As String = Path.Combine(Path.GetTempPath(), "conversion-tests-" & Process.GetCurrentProcess().Id)
    Private Shared s_bRegistered As Boolean
    ''' <summary>The 6.0.2.20 source converted once and its frames, for the tests that read it.</summary>
    Private Shared ReadOnly s_converted As New Lazy(Of Tuple(Of String, List(Of String)))(
        Function()
            Dim strSite = NewSource()
            Return Tuple.Create(strSite, Convert(strSite))
        End Function)

    ''' <summary>Runs the stand-in to its end and returns what it printed; onLine sees each line.</summary>
    Private Shared Function StandIn(ByVal strArgs As String, Optional ByVal onLine As Action(Of String) = Nothing) As List(Of String)
        Dim info As New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ProductStandIn.exe"), strArgs) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = s_strRegistry
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim lines As New List(Of String)
        Using p As Process = Process.Start(info)
            Dim strLine As String = p.StandardOutput.ReadLine()
            While strLine IsNot Nothing
                lines.Add(strLine)
                If onLine IsNot Nothing Then onLine(strLine)
                strLine = p.StandardOutput.ReadLine()
            End While
            p.WaitForExit()
        End Using
        Return lines
    End Function

    ''' <summary>A new folder holding the test source (plus the tests/data SQL files named) and its .dbs.</summary>
    Friend Shared Function NewSource(Optional ByVal strMore As String = "", Optional ByVal strSql As String = "") As String
        If Not s_bRegistered Then
            StandIn("register " & Target & " " & Path.Combine(s_strRegistry, "v639"))
            s_bRegistered = True
        End If
        Dim strDir As String = Path.Combine(s_strRegistry, Guid.NewGuid().ToString("N"))
        Run("bash", """" & Path.Combine(RepoRoot, "tests", "data", "build-site.sh") & """ " & strDir & " " & strMore)
        Dim strSite As String = Path.Combine(strDir, "site.accdb")
        If strSql <> "" Then Execute(strSite, strSql)
        Return strSite
    End Function

    Friend Shared Function Convert(ByVal strSite As String, Optional ByVal strHardware As String = "0", Optional ByVal onLine As Action(Of String) = Nothing, Optional ByVal strLog As String = Nothing) As List(Of String)
        If strLog Is Nothing Then strLog = Path.Combine(Path.GetDirectoryName(strSite), "convert.log")
        ' Each conversion has a pipe of its own, so one left running by a failed test blocks no other.
        Return StandIn("convert t" & Guid.NewGuid().ToString("N") & " " & strSite & " " & Target & " " & strHardware & " " & strLog & " Verbose", onLine)
    End Function

    Private Shared Function Deltas(ByVal frames As List(Of String)) As String()
        Return frames.Where(Function(s) s.StartsWith("STATUS Applying deltas... ")).Select(Function(s) s.Substring(26)).ToArray()
    End Function

    <Fact>
    Public Sub ConvertsAnOlderDatabaseToTheTargetVersion()
        Dim strSite As String = s_converted.Value.Item1
        Dim strDir As String = Path.GetDirectoryName(strSite)
        Dim frames As List(Of String) = s_converted.Value.Item2

        Assert.Equal({"STATUS Initializing...", "STATUS Transferring data...", "STATUS Applying deltas...", "STATUS Updating string table...",
                      "STATUS Updating static tables...", "DONE "}, frames.Where(Function(s) s.StartsWith("STATUS") And Not s.Contains("... ") Or s.StartsWith("DONE")))
        ' The compacted converted file has replaced the source, with the target's version and the source's OS.
        Assert.Equal("64|6|3|9|0", Scalar(strSite, "SELECT product, major_version, minor_version, db_version, build_id FROM VersionDatabase"))
        Assert.Equal("5", Scalar(strSite, "SELECT os FROM VersionAVDAP"))
        Assert.False(File.Exists(Path.Combine(strDir, "converted.accdb")))
        ' Deltas from 6.0.3.2 on changed the transferred rows: a user for each account, the default
        ' DTMF payload, SIP stations no longer camped on as landlines, a Cloudlink row.
        Assert.Equal("1|jsmith|3", Scalar(strSite, "SELECT user_id, login, password_id FROM Users"))
        Assert.Equal("101", Scalar(strSite, "SELECT dtmf_decoding_payload FROM CpcIPPorts"))
        Assert.Equal({"10|0", "11|2"}, Rows(strSite, "SELECT device_id, afc_camped_on_to_this_dev_type_id FROM Stations ORDER BY 1"))
        Assert.Equal("1", Scalar(strSite, "SELECT count(*) FROM CloudlinkConfigurations"))
        ' The country's strings and flavor; the version folder's schema file, the old one kept.
        Assert.Equal("1|Color", Scalar(strSite, "SELECT * FROM StringTable"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(s_strRegistry, "v639", "schema.dbs")), File.ReadAllBytes(Path.Combine(strDir, "site.dbs")))
        Assert.True(File.Exists(Path.Combine(strDir, "site.dbs.bak")))
        Assert.Contains("Updating status tables... DeviceTypeInformation-->DeviceTypeInformation", File.ReadAllText(Path.Combine(strDir, "convert.log")))
    End Sub

    <Fact>
    Public Sub DeltasRunAfterTheSourceVersionUpToTheTarget()
        Assert.Equal({"6.0.3.2", "6.0.6.12", "6.0.9.48", "6.0.11.70", "6.0.11.81", "6.1.2.9", "6.1.3.51", "6.2.3.50", "6.3.5.16", "6.3.7.50", "6.3.7.76"},
                     Deltas(s_converted.Value.Item2))

        ' A source at a delta's own version skips that delta and the ones before it.
        Dim strSite As String = NewSource("", "UPDATE VersionDatabase SET minor_version = 3, db_version = 5, build_id = 16")
        Dim frames As List(Of String) = Convert(strSite)
        Assert.Equal("DONE ", frames.Last())
        Assert.Equal({"6.3.7.50", "6.3.7.76"}, Deltas(frames))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM Users"))
        Assert.Equal("0", Scalar(strSite, "SELECT count(*) FROM CloudlinkConfigurations"))
        Assert.Equal({"10|0", "11|2"}, Rows(strSite, "SELECT device_id, afc_camped_on_to_this_dev_type_id FROM Stations ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub TransferBindsColumnsByNameAndTheRenamedColumn()
        Dim strSite As String = s_converted.Value.Item1
        ' system_forwarding_path_id goes to forwarding_path_id; a longer text is cut to the target's size.
        Assert.Equal("4|1|10", Scalar(strSite, "SELECT forwarding_path_id, [order], device_id FROM ForwardingPoints"))
        Assert.Equal("Front desk station at the main entrance of the bui", Scalar(strSite, "SELECT description FROM Devices WHERE device_id = 10"))
        ' The country's PTP steps removed their rows from the source before the transfer.
        Assert.Equal({"8|8|1270"}, Rows(strSite, "SELECT * FROM Boards"))
        Assert.Equal({"1"}, Rows(strSite, "SELECT * FROM AudiotexRecordings"))
        Assert.Equal("2|11", Scalar(strSite, "SELECT min(device_id), max(device_id) FROM Devices"))
    End Sub

    <Fact>
    Public Sub ProductCodeIsForcedToPlatform64AndAnInvalidOneIsReplaced()
        ' 16449 keeps its country bits: 65.
        Dim strSite As String = NewSource("", "UPDATE VersionCP SET Product = 16449")
        Assert.DoesNotContain(Convert(strSite), Function(s) s.StartsWith("WARNING"))
        Assert.Equal("65|65", Scalar(strSite, "SELECT p.Product, d.product FROM VersionCP p, VersionDatabase d"))

        ' 66 is no platform-64 product: a warning, and 64.
        strSite = NewSource("", "UPDATE VersionCP SET Product = 66")
        Assert.Contains(Convert(strSite), Function(s) s.StartsWith("WARNING The product type in the source database is invalid"))
        Assert.Equal("64|64", Scalar(strSite, "SELECT p.Product, d.product FROM VersionCP p, VersionDatabase d"))
    End Sub

    <Fact>
    Public Sub BadInputEndsWithTheErrorInAnExceptionFrame()
        ' With no fields there is no pipe name, so nothing can be reported: the program just ends.
        Assert.Equal({"DraleLio ended with no frame (exit code 0)"}, StandIn("convert"))

        Dim strSite As String = NewSource()
        Dim strMissing As String = Path.Combine(Path.GetDirectoryName(strSite), "missing.accdb")
        Assert.Equal("EXCEPTION The database '" & strMissing & "' is invalid or could not be opened. Please verify the name or select a valid database.",
                     Convert(strMissing).Last())
        Assert.StartsWith("EXCEPTION (AccXfer) Hardware upgrade value is invalid (Command String: 12"" ", Convert(strSite, "12").Last())

        Execute(strSite, "UPDATE VersionDatabase SET major_version = 7")
        Assert.Equal("EXCEPTION This program can only perform database upgrades. To convert from 7.0.2.20 to 6.3.9.0 is invalid.", Convert(strSite).Last())
        Assert.Equal("7", Scalar(strSite, "SELECT major_version FROM VersionDatabase"))
    End Sub

    <Fact>
    Public Sub ALogFileThatCannotBeCreatedIsReportedOnceAndTheConversionGoesOnWithoutIt()
        Dim strSite As String = NewSource()
        ' The log's folder would be inside the site file.
        Dim conversion = Threading.Tasks.Task.Run(Function() Convert(strSite, strLog:=Path.Combine(strSite, "convert.log")))
        Dim strBox As String = Run("timeout", "60 xdotool search --sync --onlyvisible --name ""Log File Error""").Split(ControlChars.Lf)(0)
        Run("xdotool", "key --window " & strBox & " Return")
        Assert.True(conversion.Wait(TimeSpan.FromMinutes(3)), "the conversion did not end")
        Assert.Equal("DONE ", conversion.Result.Last())
        Assert.Equal("1|Color", Scalar(strSite, "SELECT * FROM StringTable"))
    End Sub

    <Fact>
    Public Sub CancelAsksAndEndsWithExit()
        Dim strSite As String = NewSource("many.sql")
        Dim bCancelled As Boolean = False
        ' Once the transfer has begun, click Cancel and answer Yes, as a user does.
        Dim frames As List(Of String) = Convert(strSite, "0",
            Sub(strLine)
                If bCancelled Or strLine <> "STATUS Transferring data..." Then Return
                bCancelled = True
                Dim strWindow As String = Run("xdotool", "search --onlyvisible --name ""5000 CP Data Migration""").Split(ControlChars.Lf)(0)
                Dim size() As String = Run("xdotool", "getwindowgeometry " & strWindow).Split(" "c).Last().Trim().Split("x"c)
                ' The button's centre at (298, 15) of the 337 x 63 form, as laid out.
                Run("xdotool", "mousemove --window " & strWindow & " " & (CInt(size(0)) * 298 \ 337) & " " & (CInt(size(1)) * 15 \ 63) & " click 1")
                Dim strBox As String = Run("timeout", "30 xdotool search --sync --onlyvisible --name ""Cancel 5000 CP Database Conversion""").Split(ControlChars.Lf)(0)
                Run("xdotool", "key --window " & strBox & " Return")
            End Sub)
        Assert.True(bCancelled)
        Assert.Contains("EXIT ", frames)
        ' Cleanup creates no configuration form (frMain is disposed by then) only to close it.
        Assert.DoesNotContain(frames, Function(s) s.Contains("ObjectDisposedException"))
        Assert.DoesNotContain("STATUS Applying deltas...", frames)
    End Sub

End Class
