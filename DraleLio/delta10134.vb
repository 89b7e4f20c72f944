Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta10134

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.0.1.34"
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
        PertainsToBuildID = 34
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' ip Call configuration rec also cotains DTMF Call Setup
        On Error GoTo ErrorHandler

        Dim sqlStmt As String

        ' Without a WHERE clause, 5 overwrites every row whatever it held before, so running the
        ' delta again gives the same result.
        sqlStmt = "UPDATE [CallConfigurationsIP] SET [dtmf_encoding_setting] = 5"
        m_dbTarget.Execute(sqlStmt)

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta10134"

        ' True runs the failed UPDATE again through Resume. False abandons it and skips the
        ' progress increment.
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
