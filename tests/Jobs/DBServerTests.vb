Imports Xunit
Imports DBAccessServer_6_3_9
Imports DBAccessServer_6_3_9.Common

''' <summary>DBServer: open the database and run one task in a transaction.</summary>
Public Class DBServerTests

    ''' <summary>
    ''' Every caller expects InitializeDatabase to return True, even for a path with no file (the
    ''' ".missing" and logoff cases below), so a bad path only shows once a task runs.
    ''' </summary>
    Private Function Server(ByVal strDb As String) As DBServer
        Dim srv As New DBServer
        Assert.True(srv.InitializeDatabase(strDb, False))
        Return srv
    End Function

    <Fact>
    Public Sub TaskWritesAndCommits()
        Dim strDb = NewDatabase()
        ' The test expects one DHCPServerOptions row per id in the nested array, each carrying the
        ' third and fourth elements, so {7, 8} with 15 and 1 becomes "7|15|1" and "8|15|1".
        Dim arrTaskData As Object = New Object() {0, New Object() {7, 8}, 15, 1, 0}

        Assert.Equal(0, Server(strDb).DoTask(AcsTaskId.kTaskGetHostOfficeTimeZoneOffset, 0, arrTaskData))

        Assert.Equal({"7|15|1", "8|15|1"}, Rows(strDb, "SELECT option_definition_id, option_id, option_scope FROM DHCPServerOptions ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub FailuresRollBackAndReturnTheirError()
        Dim strDb = NewDatabase()
        Dim srv = Server(strDb)
        Dim nResult, nMissing As Integer

        ' Both failures run inside ClosingMessageBoxes, whose returned list must hold two boxes,
        ' one per failing task.
        Dim boxes = ClosingMessageBoxes(Sub()
                                            ' Task id 12 with empty data is expected to fail with
                                            ' vbObjectError + 1.
                                            nResult = srv.DoTask(12, 0, New Object() {})
                                            nMissing = Server(strDb & ".missing").DoTask(AcsTaskId.kTaskGetHostOfficeTimeZoneOffset, 0, New Object() {0, New Object() {1}, 15, 1, 0})
                                        End Sub)

        Assert.Equal(vbObjectError + 1, nResult)
        Assert.NotEqual(0, nMissing)
        Assert.Equal(2, boxes.Count)
        ' The transaction has ended: the next task runs and commits.
        Assert.Equal(0, srv.DoTask(AcsTaskId.kTaskGetHostOfficeTimeZoneOffset, 0, New Object() {0, New Object() {9}, 15, 1, 0}))
        ' Option id 9 must be the only row left in this database, so no row from the failed task
        ' id 12 remains.
        Assert.Equal("9", Scalar(strDb, "SELECT option_definition_id FROM DHCPServerOptions"))
    End Sub

    <Fact>
    Public Sub LogoffOpensNothing()
        ' A random name in the temp folder means no file exists at this path before the task runs.
        Dim strDb = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".accdb")

        Dim boxes = ClosingMessageBoxes(Sub() Assert.Equal(0, Server(strDb).DoTask(AcsTaskId.kTaskLogoff, 0, New Object() {})))

        Assert.Empty(boxes)
        ' Logoff returns 0, shows no box and leaves no file behind, so it never creates the
        ' database.
        Assert.False(IO.File.Exists(strDb))
    End Sub

End Class
