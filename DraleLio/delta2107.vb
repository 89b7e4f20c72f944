Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' One operation covering both LoopStarts and CPInformation. Progress increments once, after both
''' tables.
''' </summary>
Friend Class delta2107
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.1.0.7"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 1
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 0
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 7
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Any error jumps to Err_Handler, where HandleException chooses between retrying the
        ' failing statement and leaving through Err_Bail.
        On Error GoTo Err_Handler

        Dim rsLS As Recordset
        Dim rsCPI As Recordset

        ' Changes One
        rsLS = dbTgt.OpenRecordset("LoopStarts")
        While Not (rsLS.EOF)
            ' Every LoopStarts row gets both flags set to "False", whatever they held before.
            rsLS.Edit()
            ' new fields
            rsLS.Fields("auto_hybrid_balance_flag").Value = "False"
            rsLS.Fields("hybrid_balance_needs_test").Value = "False"
            rsLS.Update(1, False)
            rsLS.MoveNext()
        End While
        rsLS.Close()
        rsLS = Nothing
        ' Every CPInformation row gets a retest time of 0.
        rsCPI = dbTgt.OpenRecordset("CPInformation")
        While Not (rsCPI.EOF)
            rsCPI.Edit()
            rsCPI.Fields("hybrid_balance_retest_time").Value = "0"
            rsCPI.Update(1, False)
            rsCPI.MoveNext()
        End While
        rsCPI.Close()
        rsCPI = Nothing
        ' Progress counts once, after both tables, so an error that bails out skips it.
        frController.IncrementProgress()

Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta2107") Then
            ' Resume reruns the statement that raised the error, while Resume Err_Bail leaves
            ' without doing the remaining steps.
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
