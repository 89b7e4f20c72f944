Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta5102

'**********************************************************************
'* Purpose: This code promotes the 5.1.0.2 delta to the current
'*          assembly.
'**********************************************************************

    Public Function NumOperations() As Short
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to the number of delta methods
    ' inside of this class.
    '-----------------------------------------------------------------------------

        NumOperations = 2

    End Function
    
    Public Function PertainsToVersion() As String
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to which version this delta class
    ' should be applied.
    '-----------------------------------------------------------------------------
    
        PertainsToVersion = "5.1.0.2"

    End Function
    
    Public Function PertainsToMajorVersion() As Integer
    
        PertainsToMajorVersion = 5

    End Function
    
    Public Function PertainsToMinorVersion() As Integer
    
        PertainsToMinorVersion = 1

    End Function
    
    Public Function PertainsToDatabaseVersion() As Integer
    
        PertainsToDatabaseVersion = 0

    End Function
    
    Public Function PertainsToBuildID() As Integer
    
        PertainsToBuildID = 2

    End Function
    
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code block will upgrade our system from release 5.1.0.1
    '            to 5.1.0.2.  This was provided from the findings of the 5.1.0.3
    '            build testing.
    '**********************************************************************
    
        On Error GoTo error_handler

        '----------------------------------------------------------------------------------------------
        'Purpose:     The advanced_conferencing_concurrent_channel_limit was set to a maximum of 40 due
        '             to a design limitation.  It is now raised.
        '----------------------------------------------------------------------------------------------
        
        Dim rsMD As Dao.Recordset
        Dim rsTL As Dao.Recordset
        Dim rs As Dao.Recordset
        Dim intNumAdHocConferenceParties As Integer
        Dim intNumAdvConfChannels As Integer
        ' The ad hoc party limit is set to 20 and the concurrent channel limit to 45
        ' unconditionally, replacing whatever value was stored.
        intNumAdHocConferenceParties = 20
        intNumAdvConfChannels = 45
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     The advanced_conferencing_ad_hoc_party_limit defaults to 20 in this release.
        'Purpose:     The advanced_conferencing_concurrent_channel_limit defaults to 45 in this release.
        '----------------------------------------------------------------------------------------------
        rsMD = dbTgt.OpenRecordset("MetaDatabase")
        ' Edits the first MetaDatabase row with no EOF check, so an empty table raises an error
        ' into the handler.
        With rsMD
            .Edit()
            .Fields("advanced_conferencing_ad_hoc_party_limit").Value = intNumAdHocConferenceParties
            .Fields("advanced_conferencing_concurrent_channel_limit").Value = intNumAdvConfChannels
            .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
        End With
        rsMD.Close()
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     The final_heap_warning_percentage defaults to 5 in this release.
        'Purpose:     The initial_heap_warning_percentage defaults to 10 in this release.
        '----------------------------------------------------------------------------------------------
        rsTL = dbTgt.OpenRecordset("TimersAndLimits")
        With rsTL
            ' Each percentage is written only when it differs, and each change is its own Edit and
            ' Update on the first TimersAndLimits row.
            If (.Fields("final_heap_warning_percentage").Value <> 5) Then
                .Edit()
                .Fields("final_heap_warning_percentage").Value = 5
                .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            End If
            If (.Fields("initial_heap_warning_percentage").Value <> 10) Then
                .Edit()
                .Fields("initial_heap_warning_percentage").Value = 10
                .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            End If
        End With
        rsTL.Close()
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     Be sure that a basic password exists for Elderix
        '----------------------------------------------------------------------------------------------
        If (m_bSourceIsElderix = True) Then
            ' Overwrites password_4_0_plus on the first PasswordsSystem row with a fixed value.
            ' The value is stored as written and not passed through any Transform.
            rs = dbTgt.OpenRecordset("PasswordsSystem")
            With rs
                .Edit()
                .Fields("password_4_0_plus").Value = "b5beebd5c9e5b9"
                .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            End With
            rs.Close()
        End If
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     Be sure that the spare reserved fields are cleared.
        '----------------------------------------------------------------------------------------------
        rs = dbTgt.OpenRecordset("CPInformation")
        ' An empty CPInformation is skipped. Otherwise all fifteen spare fields are zeroed and
        ' their contents are lost, so anything kept in them has to be moved before this runs.
        If (Not rs.EOF) Then
            With rs
                .Edit()
                .Fields("spare_byte_data_1").Value = 0
                .Fields("spare_byte_data_2").Value = 0
                .Fields("spare_byte_data_3").Value = 0
                .Fields("spare_byte_data_4").Value = 0
                .Fields("spare_byte_data_5").Value = 0
                .Fields("spare_word_data_1").Value = 0
                .Fields("spare_word_data_2").Value = 0
                .Fields("spare_word_data_3").Value = 0
                .Fields("spare_word_data_4").Value = 0
                .Fields("spare_word_data_5").Value = 0
                .Fields("spare_long_data_1").Value = 0
                .Fields("spare_long_data_2").Value = 0
                .Fields("spare_long_data_3").Value = 0
                .Fields("spare_long_data_4").Value = 0
                .Fields("spare_long_data_5").Value = 0
                .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            End With
        End If
        rs.Close()
        ' Progress is reported after the settings edits and again after the LoggingOptions
        ' transfer.
        Call frController.IncrementProgress()
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     New System Wide Logging Options table to replace FileMgmtOptions
        '----------------------------------------------------------------------------------------------
        Call TransferTableData(m_dbDefault, "LoggingOptions", m_dbTarget, "LoggingOptions", "logging_file_id", _
                               False, 5, False, True)
        ' The LoggingOptions rows come from m_dbDefault, keyed by logging_file_id, not from dbSrc.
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
    strHandleException = "delta5102"
    ' True from HandleException retries the failing statement. Otherwise the remaining steps are
    ' skipped.
    If HandleException(strHandleException) Then Resume
    Resume safe_exit
        
    End Sub
    
End Class
