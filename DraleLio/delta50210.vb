Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta50210

'**********************************************************************
'* Purpose: This code promotes the 5.0.2.10 delta to the current
'*          assembly.
'**********************************************************************

    Public Function NumOperations() As Short
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to the number of delta methods
    ' inside of this class.
    '-----------------------------------------------------------------------------

        NumOperations = 4

    End Function
    
    Public Function PertainsToVersion() As String
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to which version this delta class
    ' should be applied.
    '-----------------------------------------------------------------------------
    
        PertainsToVersion = "5.0.2.10"

    End Function
    
    Public Function PertainsToMajorVersion() As Integer
    
        PertainsToMajorVersion = 5

    End Function
    
    Public Function PertainsToMinorVersion() As Integer
    
        PertainsToMinorVersion = 0

    End Function
    
    Public Function PertainsToDatabaseVersion() As Integer
    
        PertainsToDatabaseVersion = 2

    End Function
    
    Public Function PertainsToBuildID() As Integer
    
        PertainsToBuildID = 10

    End Function
    
    ''' <summary>
    ''' Each step reports progress once. On error, HandleException decides what happens next. True
    ''' retries the failing statement through Resume. False jumps to safe_exit and skips the
    ''' remaining steps, and rows already updated stay written.
    ''' </summary>
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code block will upgrade our system from release 5.0.2.9
    '            to 5.0.2.10.  This was provided from the findings of the
    '            5.1 GA candidate build testing.
    '**********************************************************************
    
        On Error GoTo error_handler

        '----------------------------------------------------------------------------------------------
        'Purpose:     When the source is an Elderix, copy each station's hot_desk_destination_enable_flag
        '             from the source into the external_pbx_enable_flag of the target station and
        '             then set the hot_desk_destination_enable_flag = 0 on the target station.
        '----------------------------------------------------------------------------------------------
        
        Dim logSys As Boolean
        Dim macAddr As Long
        Dim intMaxMailboxID As Integer
        Dim strSQL As String
        Dim rsS As Dao.Recordset
        Dim rsDevTgt As Dao.Recordset
        Dim rsCP As Dao.Recordset
        Dim rsDMPlus As Dao.Recordset
        Dim rsStations As Dao.Recordset
        Dim rsStationsVolatile As Dao.Recordset
        
        'start by adding a volatile record for each station
        rsStations = dbTgt.OpenRecordset("Stations")
        ' Each target station gets one new StationsVolatile row holding its device_id and
        ' active_hot_desk_device_id 1. No check is made for existing rows, so a second run adds
        ' another row per station or fails on a key.
        rsStationsVolatile = dbTgt.OpenRecordset("StationsVolatile")
        Do While Not rsStations.EOF
            rsStationsVolatile.AddNew()
            rsStationsVolatile.Fields("device_id").Value = rsStations.Fields("device_id").Value
            rsStationsVolatile.Fields("active_hot_desk_device_id").Value = 1
            rsStationsVolatile.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            rsStations.MoveNext()
        Loop
        rsStations.Close()
        rsStationsVolatile.Close()
        Call frController.IncrementProgress()
        
        'set the max mailbox users
        intMaxMailboxID = 250
        rsCP = dbTgt.OpenRecordset("CPInformation")
        ' Reads the first CPInformation row with no EOF check, so an empty table raises an error
        ' into the handler.
        logSys = rsCP.Fields("processing_server").Value
        If logSys Then
            rsDMPlus = dbTgt.OpenRecordset("MetaDatabaseAVDAP")
            ' An empty MetaDatabaseAVDAP is skipped. Otherwise only its first row receives the
            ' limit of 250.
            If Not rsDMPlus.EOF And Not rsDMPlus.BOF Then
                With rsDMPlus
                    .Edit()
                    .Fields("uvm_enhanced_email_synchronization_mailbox_limit").Value = intMaxMailboxID
                    .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                End With
            End If
            rsDMPlus.Close()
        End If
        rsCP.Close()
        Call frController.IncrementProgress()
        
        If (m_bSourceIsElderix = True) Then
            rsS = dbSrc.OpenRecordset("Stations")
            Do While Not rsS.EOF
                macAddr = rsS.Fields("device_id").Value
                ' device_id is a Long, so it is concatenated without quotes. Matching relies on a
                ' station keeping the same device_id in both databases.
                strSQL = "SELECT * FROM [Stations] WHERE ( ([device_id] = " & macAddr & ") )"
                rsDevTgt = dbTgt.OpenRecordset(strSQL)
                ' Source stations with no target row are skipped.
                If (rsDevTgt.RecordCount > 0) Then
                    With rsDevTgt
                        .Edit()
                        ' The flag is read from the source row, so clearing the target's
                        ' hot_desk_destination_enable_flag does not change what is copied.
                        .Fields("external_pbx_enable_flag").Value = rsS.Fields("hot_desk_destination_enable_flag").Value
                        .Fields("hot_desk_destination_enable_flag").Value = False
                        .Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                     End With
                 End If
                rsS.MoveNext()
                rsDevTgt.Close()
            Loop
            rsS.Close()
        End If
        Call frController.IncrementProgress()
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     Be sure that the UVM phone application tables are filled with basic
        '             First-Time-Entry data.
        '----------------------------------------------------------------------------------------------
        Call TransferTableData(m_dbDefault, "PhoneApplications", m_dbTarget, "PhoneApplications", "application_id", True, 0, True, False)
        ' These defaults come from m_dbDefault into m_dbTarget, not from the dbSrc and dbTgt
        ' parameters.
        Call TransferTableData(m_dbDefault, "PhoneApplicationProfiles", m_dbTarget, "PhoneApplicationProfiles", _
                               "application_profile_id", True, 0, True, False)
        Call TransferTableData(m_dbDefault, "PhoneApplicationProfileApplications", m_dbTarget, _
             "PhoneApplicationProfileApplications", "application_profile_id", True, 0, True, False)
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
    strHandleException = "delta50210"
    ' A handler that keeps returning True retries the same statement again and again.
    If HandleException(strHandleException) Then Resume
    Resume safe_exit
        
    End Sub
    
End Class
