Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta1216

    Public Function NumOperations() As Short
        NumOperations = 2
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.2.1.6"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 2
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 1
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 6
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Set the vals for number of off node devices and number of remote nodes
        ' as well as turn keyset call data logging on
        On Error GoTo ErrorHandler

        Dim rs As Recordset
        Dim sqlStmt As String

        rs = dbTgt.OpenRecordset("Keysets")
        While Not rs.EOF
            rs.Edit()
            ' This is the opposite of the Keysets step in the 1.1.2.x deltas. Only exact "False"
            ' values become "True".
            If rs.Fields("call_data_logs_enabled").Value = "False" Then
                rs.Fields("call_data_logs_enabled").Value = "True"
            End If
            rs.Update()
            rs.MoveNext()
        End While
        rs.Close()

        frController.IncrementProgress()

        rs = Nothing

        rs = dbTgt.OpenRecordset("MetaDatabase")
        ' Every MetaDatabase row gets the same two values, stored as the strings "15000" and "98",
        ' whatever it held before.
        While Not rs.EOF
            rs.Edit()
            rs.Fields("off_node_devices").Value = "15000"
            rs.Fields("remote_nodes").Value = "98"
            rs.Update()
            rs.MoveNext()
        End While
        rs.Close()

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta1216"

        ' True runs the failing statement again through Resume. False jumps to EndRoutine,
        ' skipping any remaining step and its progress increment.
        If (HandleException(strProcName)) Then
            ' Debug mode
            Resume
        Else
            ' Release mode
            Resume EndRoutine
        End If

EndRoutine:

    End Sub

End Class
