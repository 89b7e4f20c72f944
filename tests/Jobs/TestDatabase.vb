Imports System.IO
Imports System.Windows.Forms
Imports Mono.Data.Sqlite

' Tests share message boxes and files, so they run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the shipped database from data/ once per run and hands each test a fresh copy; reads
''' rows back with plain SQLite; closes the message boxes the code under test shows.
''' </summary>
Public Module TestDatabase

    Public ReadOnly RepoRoot As String = FindRepoRoot()
    Private m_strBuilt As String

    Private Function FindRepoRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(dir.FullName, "data", "build.sh"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    ''' <summary>
    ''' Runs a program to its end (five minutes at most) and returns its output; a failure fails the
    ''' test. A registry path gives the program that private Mono registry.
    ''' </summary>
    Public Function Run(ByVal strFile As String, ByVal strArgs As String, Optional ByVal strRegistry As String = Nothing) As String
        Dim info As New ProcessStartInfo(strFile, strArgs) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        If strRegistry IsNot Nothing Then info.EnvironmentVariables("MONO_REGISTRY_PATH") = strRegistry
        Using p As Process = Process.Start(info)
            Dim tOut = p.StandardOutput.ReadToEndAsync(), tErr = p.StandardError.ReadToEndAsync()
            ' A message box left open would wait forever.
            If Not p.WaitForExit(300000) Then
                p.Kill()
                Throw New TimeoutException(strFile & " " & strArgs & " did not end")
            End If
            Dim strOut As String = tOut.Result & tErr.Result
            If p.ExitCode <> 0 Then Throw New Exception(strFile & " " & strArgs & " failed: " & strOut)
            Return strOut
        End Using
    End Function

    ''' <summary>The folder data/build.sh built for this run.</summary>
    Public Function BuiltFolder() As String
        If m_strBuilt Is Nothing Then
            Dim strDir As String = Path.Combine(Path.GetTempPath(), "jobs-tests-" & Process.GetCurrentProcess().Id)
            Run("bash", """" & Path.Combine(RepoRoot, "data", "build.sh") & """ """ & strDir & """")
            m_strBuilt = strDir
        End If
        Return m_strBuilt
    End Function

    ''' <summary>A fresh copy of one of the built files, plus optional SQL run on it.</summary>
    Public Function NewDatabase(Optional ByVal strFile As String = "empty.accdb", Optional ByVal strSql As String = "") As String
        Dim strPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & Path.GetExtension(strFile))
        File.Copy(Path.Combine(BuiltFolder(), strFile), strPath)
        If strSql <> "" Then Execute(strPath, strSql)
        Return strPath
    End Function

    Private Function Open(ByVal strPath As String) As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & strPath)
        cn.Open()
        Return cn
    End Function

    Public Sub Execute(ByVal strPath As String, ByVal strSql As String)
        Using cn = Open(strPath), cmd = New SqliteCommand(strSql, cn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of a query, each as its values joined by "|".</summary>
    Public Function Rows(ByVal strPath As String, ByVal strSql As String) As List(Of String)
        Dim lst As New List(Of String)
        Using cn = Open(strPath), cmd = New SqliteCommand(strSql, cn), rd = cmd.ExecuteReader()
            While rd.Read()
                Dim values(rd.FieldCount - 1) As String
                For i As Integer = 0 To rd.FieldCount - 1
                    values(i) = Convert.ToString(rd.GetValue(i))
                Next
                lst.Add(String.Join("|", values))
            End While
        End Using
        Return lst
    End Function

    Public Function Scalar(ByVal strPath As String, ByVal strSql As String) As String
        Dim lst = Rows(strPath, strSql)
        Return If(lst.Count = 0, Nothing, lst(0))
    End Function

    ''' <summary>
    ''' Runs one task on a new DBServer, as its caller does, and returns what DoTask returned; the
    ''' message boxes it showed go to boxes.
    ''' </summary>
    Public Function TaskResult(ByVal strDb As String, ByVal lTaskId As Integer, ByVal lFolderType As Integer, ByVal arrTaskData As Object, Optional ByRef boxes As List(Of String) = Nothing) As Integer
        Dim srv As New DBAccessServer_6_3_9.DBServer
        Dim nResult As Integer = -1
        Xunit.Assert.True(srv.InitializeDatabase(strDb, False))
        boxes = ClosingMessageBoxes(Sub() nResult = srv.DoTask(lTaskId, lFolderType, arrTaskData))
        Return nResult
    End Function

    ''' <summary>Runs one task and asserts that it succeeded without a message box.</summary>
    Public Sub TaskSucceeds(ByVal strDb As String, ByVal lTaskId As Integer, ByVal lFolderType As Integer, ByVal arrTaskData As Object)
        Dim boxes As List(Of String) = Nothing
        Xunit.Assert.Equal(0, TaskResult(strDb, lTaskId, lFolderType, arrTaskData, boxes))
        Xunit.Assert.Empty(boxes)
    End Sub

    ''' <summary>A change-extension task: device ids, their old extensions, new ones (Nothing deletes).</summary>
    Public Function Change(ByVal ids() As Object, ByVal oldExtensions() As Object, ByVal newExtensions() As Object) As Object()
        Return New Object() {ids, oldExtensions, newExtensions}
    End Function

    ''' <summary>
    ''' Runs the action on this thread while a timer closes every message box it shows, and
    ''' returns the boxes' texts.
    ''' </summary>
    Public Function ClosingMessageBoxes(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                         If frm.Modal Then
                                             texts.Add(String.Join(" ", frm.Controls.Cast(Of Control)().Select(Function(c) c.Text)) & frm.Text)
                                             frm.Close()
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            action()
        End Using
        Return texts
    End Function

End Module
