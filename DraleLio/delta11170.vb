Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta11170

    Public Function NumOperations() As Short
        ' Must stay equal to the three IncrementProgress calls in ApplyTo.
        NumOperations = 3
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.1.1.70"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 1
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 1
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 70
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Set the "Wild bonus" board in position 4 to be the new "wild bonus2" board

        On Error GoTo ErrorHandler

        Dim rs As Recordset
        Dim sqlStmt As String

        ' Update the Boards table
        sqlStmt = "UPDATE [Boards] SET [type_id] = 262 WHERE [board_id] = 4"
        ' Each statement matches a single board_id, so a table without that board is left as it
        ' is.
        m_dbTarget.Execute(sqlStmt)

        sqlStmt = "UPDATE [Boards] SET [type_id] = 262 WHERE [board_id] = 5"
        m_dbTarget.Execute(sqlStmt)

        sqlStmt = "UPDATE [Boards] SET [type_id] = 880 WHERE [board_id] = 10"
        m_dbTarget.Execute(sqlStmt)

        sqlStmt = "UPDATE [Boards] SET [type_id] = 881 WHERE [board_id] = 11"
        m_dbTarget.Execute(sqlStmt)

        frController.IncrementProgress()

        ' Update board 4 to board 10 transitions.
        sqlStmt = "UPDATE [PhysicalDevices] SET [board_id] = 10 WHERE [board_id] = 4"
        ' Boards 10 and 11 are already retyped by this point, before any devices move onto them.
        m_dbTarget.Execute(sqlStmt)

        sqlStmt = "UPDATE [PhysicalDevices] SET [board_id] = 11 WHERE [board_id] = 5"
        m_dbTarget.Execute(sqlStmt)

        frController.IncrementProgress()

        ' Add Feature Code for 929-1500
        frController.AddFeatureCode("333", 138, False, False, False)

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta11170"

        ' False skips to EndRoutine, leaving the later stages and their progress increments unrun.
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
