' Stand-in for the installed database programming product, which registers its version folders and
' launches the converter. It is not that product: a plain console program that lets DraleLio run.
'   ProductStandIn register VERSION FOLDER
'       Builds FOLDER from data/ (data/build.sh) and registers it as the folder of VERSION where the
'       converter and the library look it up: the version key's CLSID value, then that class's
'       "Database Path". Mono keeps the registry under /etc/mono/registry, or $MONO_REGISTRY_PATH.
'   ProductStandIn convert [PIPE SOURCE VERSION HARDWARE LOG Verbose]
'       Starts DraleLio (beside this program) with the fields, each quoted, serves the pipe
'       "Convert" + PIPE and prints each frame as TAG message until DONE, EXCEPTION or EXIT.
'       Exits with 0 after DONE, else 1.
Imports System.IO
Imports System.IO.Pipes

Module ProductStandIn

    Function Main(ByVal args() As String) As Integer
        If args.Length = 3 AndAlso args(0) = "register" Then
            Register(args(1), Path.GetFullPath(args(2)))
            Return 0
        ElseIf args.Length >= 1 AndAlso args(0) = "convert" Then
            Return Convert(args.Skip(1).ToArray())
        End If
        Console.Error.WriteLine("usage: ProductStandIn register VERSION FOLDER | convert [PIPE SOURCE VERSION HARDWARE LOG Verbose]")
        Return 2
    End Function

    Private Sub Register(ByVal strVersion As String, ByVal strFolder As String)
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(dir.FullName, "data", "build.sh"))
            dir = dir.Parent
        End While
        Using p As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(dir.FullName, "data", "build.sh") & """ """ & strFolder & """") With {.UseShellExecute = False})
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("data/build.sh failed")
        End Using

        Dim strBaseKey As String = If(CInt(strVersion.Split("."c)(0)) < 4, "CallaTor\CS5000\Versions", "CallaTor\CS5000\Versions_4_0_Plus")
        Dim strClsId As String = Guid.NewGuid().ToString("B").ToUpper()
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & strBaseKey & "\" & strVersion, "CLSID", strClsId)
        My.Computer.Registry.SetValue("HKEY_CLASSES_ROOT\CLSID\" & strClsId, "Database Path", strFolder)
        Console.WriteLine("registered " & strFolder & " for " & strVersion)
    End Sub

    Private Function Convert(ByVal fields() As String) As Integer
        Dim pipe As NamedPipeServerStream = Nothing
        If fields.Length > 0 AndAlso fields(0).Trim() <> "" Then
            pipe = New NamedPipeServerStream("Convert" & fields(0), PipeDirection.In)
        End If

        ' Mono's Command() joins the arguments as they arrive, so each field is one argument that keeps
        ' its quotes (\"field\" on the command line). A field holding a space would gain more quotes.
        Dim strArgs As String = String.Join(" ", fields.Select(Function(s) "\""" & s & "\"""))
        Dim strTag As String = ""
        Using p As Process = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DraleLio.exe"), strArgs) With {.UseShellExecute = False})
            If pipe IsNot Nothing Then
                Dim connecting = pipe.WaitForConnectionAsync()
                While Not connecting.Wait(200) AndAlso Not p.HasExited
                End While
                If connecting.IsCompleted Then
                    Using reader As New StreamReader(pipe)
                        Dim strFrame As String = reader.ReadLine()
                        ' A frame is a two-digit tag length, the tag, then the message.
                        While strFrame IsNot Nothing
                            strTag = strFrame.Substring(2, CInt(strFrame.Substring(0, 2)))
                            Console.WriteLine(strTag & " " & strFrame.Substring(2 + strTag.Length))
                            If strTag = "DONE" Or strTag = "EXCEPTION" Or strTag = "EXIT" Then Exit While
                            strFrame = reader.ReadLine()
                        End While
                    End Using
                End If
                pipe.Dispose()
            End If
            p.WaitForExit()
            If strTag = "" Then Console.WriteLine("DraleLio ended with no frame (exit code " & p.ExitCode & ")")
        End Using
        Return If(strTag = "DONE", 0, 1)
    End Function

End Module
