Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta103271

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.0.3.271"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 3
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 271
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo ErrorHandler

        Dim rs As Recordset

        rs = dbTgt.OpenRecordset("T1E1Ports")
        While Not rs.EOF

            rs.Edit()

            ' The test compares against the string "4", so only rows that match it change. Every
            ' row is still opened with Edit and saved with Update.
            If rs.Fields("line_build_out_id").Value = "4" Then

                ' Reset to default value of 0
                rs.Fields("line_build_out_id").Value = "0"

            End If

            rs.Update()

            rs.MoveNext()

        End While

        rs.Close()

        ' This is one progress step, matching NumOperations.
        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta103271"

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
