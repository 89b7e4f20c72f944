Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta10166

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.0.1.66"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 1
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 66
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Set Target System to have Maximum Number of PRI or BRI voice channels
        ' available for mission configuration use
        On Error GoTo ErrorHandler

        Dim sqlStmt As String

        ' 878 selects 28 channels and 879 selects 116. Any other m_nTargetCPUType runs no
        ' statement, but progress still advances, so the number of steps reported still equals
        ' NumOperations.
        If m_nTargetCPUType = 878 Then

            ' Every MetaDatabase row is updated, since no WHERE clause limits the statement.
            sqlStmt = "UPDATE [MetaDatabase] SET [ip_voice_channels] = 28"
            m_dbTarget.Execute(sqlStmt)

        ElseIf m_nTargetCPUType = 879 Then

            sqlStmt = "UPDATE [MetaDatabase] SET [ip_voice_channels] = 116"
            m_dbTarget.Execute(sqlStmt)

        End If

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta10166"

        ' True runs the failing statement again through Resume. False jumps to EndRoutine and
        ' skips the progress increment.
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
