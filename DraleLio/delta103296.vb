Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta103296

    Public Function NumOperations() As Short
        ' Returns 1, the count of IncrementProgress calls in ApplyTo.
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.0.3.296"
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
        PertainsToBuildID = 296
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo ErrorHandler

        Dim rs As Recordset

        rs = dbTgt.OpenRecordset("LoopStarts")
        While Not rs.EOF

            ' Edit and Update run on every row, including rows whose value is left unchanged.
            rs.Edit()

            ' Only rows still at "0" get a country default. A balance already chosen is left
            ' alone.
            If rs.Fields("hybrid_balance_id").Value = "0" Then

                ' Used the defaults -
                If m_nCountry = 1 Then
                    ' U.S. uses 600 ohms parallel to 2.16 uF
                    rs.Fields("hybrid_balance_id").Value = CShort(18)
                Else
                    ' Rest of the world uses 0 Ohms
                    rs.Fields("hybrid_balance_id").Value = CShort(3)
                End If

            End If

            rs.Update()

            rs.MoveNext()

        End While

        rs.Close()

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta103296"

        ' True resumes at the failing statement; False goes to EndRoutine, so the progress
        ' increment is skipped.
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
