Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta6000

'**********************************************************************
'* Purpose: This code promotes the 6.0.0.0 delta to the current
'*          assembly.
'**********************************************************************

    Public Function NumOperations() As Short
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to the number of delta methods
    ' inside of this class.
    '-----------------------------------------------------------------------------

        NumOperations = 1

    End Function
    
    Public Function PertainsToVersion() As String
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to which version this delta class
    ' should be applied.
    '-----------------------------------------------------------------------------
    
        PertainsToVersion = "6.0.0.0"

    End Function
    
    Public Function PertainsToMajorVersion() As Integer
    
        PertainsToMajorVersion = 6

    End Function
    
    Public Function PertainsToMinorVersion() As Integer
    
        PertainsToMinorVersion = 0

    End Function
    
    Public Function PertainsToDatabaseVersion() As Integer
    
        PertainsToDatabaseVersion = 0

    End Function
    
    Public Function PertainsToBuildID() As Integer
    
        PertainsToBuildID = 0

    End Function
    
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code block will upgrade our system from release 5.1.0.3
    '            to 6.0.0.0.
    '**********************************************************************
    
        On Error GoTo error_handler

        'set all reserved fields to 0
        Dim rs As Dao.Recordset
        ' Only the first AVDAPInformation row is touched, and its six spare fields are set to 0,
        ' discarding their contents. An empty table is skipped but still counts one progress step.
        rs = dbTgt.OpenRecordset("AVDAPInformation")
        If (Not rs.EOF) Then
            With rs
                .Edit()
                .Fields("spare_byte_data_1").Value = 0
                .Fields("spare_byte_data_2").Value = 0
                .Fields("spare_word_data_1").Value = 0
                .Fields("spare_word_data_2").Value = 0
                .Fields("spare_long_data_1").Value = 0
                .Fields("spare_long_data_2").Value = 0
                .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            End With
        End If
        rs.Close()
        Call frController.IncrementProgress()
        
    '**********************************************************************
    'Purpose: All done, just exit
    '**********************************************************************
    
    'Exit
safe_exit:
    
        Exit Sub

error_handler:
     'Interruption to program flow
    Dim strHandleException As String
    strHandleException = "delta6000"
    ' True from HandleException retries the failing statement. Otherwise the step ends at
    ' safe_exit and any update already written is kept.
    If HandleException(strHandleException) Then Resume
    Resume safe_exit
        
    End Sub
    
End Class
