Class delta40363

    Public Function NumOperations() As Short
        NumOperations = 1
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "4.0.3.63"
        Return PertainsToVersion
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 4
        Return PertainsToMajorVersion
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
        Return PertainsToMinorVersion
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 3
        Return PertainsToDatabaseVersion
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 63
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleException
        ' Each statement touches only the row with the given socket_connection_id. If that row is
        ' missing, nothing changes and no error is raised.
        dbTgt.Execute("UPDATE [SocketConnectionsStaticInformation] SET [description_id] = 2277 WHERE [socket_connection_id] = 1")
        ' Both statements run before the single progress call. If the first fails and the handler
        ' asks for no retry, this one is skipped as well.
        dbTgt.Execute("UPDATE [SocketConnections] SET [enable_flag] = 0 WHERE [socket_connection_id] = 4")
        frController.IncrementProgress()
ExitPoint:
        Exit Sub

HandleException:

        ' A True result retries the failing UPDATE; otherwise control goes to ExitPoint and
        ' progress is not counted.
        If HandleException("delta40363") Then Resume
        Resume ExitPoint
    End Sub
End Class
