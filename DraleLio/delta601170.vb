Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta601170

'**********************************************************************
'* Purpose: This code promotes the 6.0.11.70 delta to the current
'* assembly.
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
    
        PertainsToVersion = "6.0.11.70"

    End Function
    
    Public Function PertainsToMajorVersion() As Integer
    
        PertainsToMajorVersion = 6

    End Function
    
    Public Function PertainsToMinorVersion() As Integer
    
        PertainsToMinorVersion = 0

    End Function
    
    Public Function PertainsToDatabaseVersion() As Integer
    
        PertainsToDatabaseVersion = 11

    End Function
    
    Public Function PertainsToBuildID() As Integer
    
        PertainsToBuildID = 70

    End Function
    
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code promotes release 6.0.11.66 to 6.0.11.70.
    '            This was provided from the testing findings associated
    '            with 6.5.0
    '**********************************************************************
    
        On Error GoTo error_handler
    
        'COTrunkGroups Bit field range (0-7)
        'CPInformation bit fields range (0-7)
        'SIPTranslators bit field range (0-7)
        'Networking bit field range (0-7)
    
        'CPInformation bit 0 ==> Networking bit 1
        'CPInformation bit 1 ==> Unused 
        'CPInformation bit 2 ==> SIPTranslators Bit 0 
        'CPInformation bit 3 ==> SIPTranslators Bit 1
        'CPInformation bit fields Range 4-7 Spare

        'CPInformation bit field 1 ==> COTrunkGroups bit field 0 (bit 0)
        'CPInformation bit fields range 1 through 2 is a word
            'CPInformation bit field 2  ==> COTrunkGroups bit field 1
            'CPInformation bit field 3  ==> COTrunkGroups bit field 2
            'CPInformation bit field 4  ==> COTrunkGroups bit field 3
            'CPInformation bit field 5  ==> COTrunkGroups bit field 4
            'CPInformation bit field 6  ==> COTrunkGroups bit field 5
            'CPInformation bit field 7  ==> COTrunkGroups bit field 6
            'CPInformation bit field 8  ==> COTrunkGroups bit field 7
            'CPInformation bit field 9  ==> COTrunkGroups bit field 8
            'CPInformation bit field 10  ==> COTrunkGroups bit field 9
        'CPInformation bit field 11  ==> COTrunkGroups bit field 10 (bit 11)
        'CPInformation bit fields Range 12-15 Spare
        Dim logNetByte51036_601066 As Integer, logNetByte60957_601066 As Integer
        Dim logCPInfoByte601063_601066 As Integer, logCPInfoWord601066 As Integer
        Dim logSIPTransProbeByte601066 As Integer
        
        Dim rsCP As Dao.Recordset
        'verify CPInfo Byte 1 is 1 or 0
        logNetByte51036_601066 = 0
       
        'verify CPInfo Byte 2 is 1 or 0
        logNetByte60957_601066 = 0
        
        'verify CPInfo Word 1 is all 0
        logCPInfoWord601066 = 0
        
        'verify CPInfo Byte 3 is 1 or 0
        logCPInfoByte601063_601066 = 0
       
        logSIPTransProbeByte601066 = 0
        
        'look to obtain CPInformation values
        rsCP = dbTgt.OpenRecordset("CPInformation")
        ' Both bytes come from the first CPInformation row and are read before any edit. An empty
        ' table raises an error into the handler.
        logNetByte51036_601066 = rsCP.Fields("spare_byte_data_1").Value
        logNetByte60957_601066 = rsCP.Fields("spare_byte_data_3").Value
                
        Dim rs As Dao.Recordset
        rs = dbTgt.OpenRecordset("COTrunkGroups")
        
        Dim rsSIPTran As Dao.Recordset
        Dim rsNT As Dao.Recordset
        
        'Find all orig trunk groups setup in the system, we will need this info to transfer data
        Dim strSQLCOTrunk As String
        ' Only trunk groups whose device has device_type 1096 are updated.
        strSQLCOTrunk = "SELECT * FROM COTrunkGroups INNER JOIN Devices ON COTrunkGroups.device_id = Devices.device_id" & _
        " WHERE Devices.device_type = 1096"
        'create the recordset for the original CO Trunk Group devices
        rs.Close()
        rs = dbTgt.OpenRecordset(strSQLCOTrunk)
        
        Dim bytSuppressAutomaticRebootOnA1007 As Byte, bytProbeRetriesCOValue As Byte
        Dim strOrigFXORingCadenceCOTrunk As String, strReverseOrigFXORingCadenceCOTrunk As String
        Dim lngTempOrigFXORingCadenceCOTrunk As Integer, lngStringLengthCOTrunk As Long
        Dim intNewFXORingCadenceCOTrunk As Integer, intCtrCOTrunk As Integer
        Dim strTempNewFmt As String, strTempNewBinaryCOTrunk As String
        Dim strHold1 As String, strHold0 As String
        Dim lngStrTempLen As Long
        Dim bytBit1 As Byte, bytBit2 As Byte
            
        'For 6.0.11.66 to 6.0.11.70 copy byte 1 ==> Networking byte1, byte 3 ==> SIPTranslators byte 1
        If Range601066 = 1 Then
            ' Converts spare_word_data_2 to a binary string, most significant bit first, by
            ' repeated halving. For example, 6 gives "011" low bit first, reversed to "110", and
            ' zero gives "0". A negative word gives an empty string. Then
            ' suppress_automatic_reboot_on_a1007 is not written, trunk groups get 0 and the stored
            ' word is 0.
            logCPInfoWord601066 = rsCP.Fields("spare_word_data_2").Value
            
            strOrigFXORingCadenceCOTrunk = ""
            strReverseOrigFXORingCadenceCOTrunk = ""
            'turn the word into a binary string so it can be used.
            lngTempOrigFXORingCadenceCOTrunk = 0
            lngTempOrigFXORingCadenceCOTrunk = logCPInfoWord601066
            If (logCPInfoWord601066 = 0) Then
               strReverseOrigFXORingCadenceCOTrunk = CStr(0)
            ElseIf (logCPInfoWord601066 > 0) Then
                While (logCPInfoWord601066 > 1)
                    If Int(logCPInfoWord601066 / 2) <> _
                    (logCPInfoWord601066 / 2) Then
                          strOrigFXORingCadenceCOTrunk = strOrigFXORingCadenceCOTrunk & "1"
                          'Changed to Int from a simple Divide.
                          logCPInfoWord601066 = Int(logCPInfoWord601066 / 2)
                    Else
                          strOrigFXORingCadenceCOTrunk = strOrigFXORingCadenceCOTrunk & "0"
                          logCPInfoWord601066 = logCPInfoWord601066 / 2
                    End If
                End While
                strOrigFXORingCadenceCOTrunk = strOrigFXORingCadenceCOTrunk & "1"
                lngStrTempLen = Len(strOrigFXORingCadenceCOTrunk)
                While (lngStrTempLen <> 0)
                    strReverseOrigFXORingCadenceCOTrunk = _
                    strReverseOrigFXORingCadenceCOTrunk & Mid(strOrigFXORingCadenceCOTrunk, lngStrTempLen, 1)
                    lngStrTempLen = lngStrTempLen - 1
                End While
            End If
            
            lngStringLengthCOTrunk = 0
            lngStringLengthCOTrunk = Len(strReverseOrigFXORingCadenceCOTrunk)
            
            bytSuppressAutomaticRebootOnA1007 = 0
            bytProbeRetriesCOValue = 0
            'set bit 0 for suppress_automatic_reboot_on_a1007
            If (lngStringLengthCOTrunk = 1) Then
                ' A one-digit string is 0 or 1 and holds only bit 0. It sets
                ' suppress_automatic_reboot_on_a1007, the probe value stays 0 and the word stored
                ' later is 0.
                If (StrComp(strReverseOrigFXORingCadenceCOTrunk, "0", vbTextCompare) = 0) Then
                    bytSuppressAutomaticRebootOnA1007 = 0
                ElseIf (StrComp(strReverseOrigFXORingCadenceCOTrunk, "1", vbTextCompare) = 0) Then
                    bytSuppressAutomaticRebootOnA1007 = 1
                End If
                bytProbeRetriesCOValue = 0
                rsCP.Edit()
                rsCP.Fields("suppress_automatic_reboot_on_a1007").Value = bytSuppressAutomaticRebootOnA1007
                rsCP.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            End If
                   
            'set the probe retries and do_not_propagate_orig_cid_to_pa_identity
            'if the string is greater than 1
            strHold1 = ""
            strHold0 = ""
            strTempNewBinaryCOTrunk = strReverseOrigFXORingCadenceCOTrunk
            ' With two or more digits, the last character is bit 0
            ' (suppress_automatic_reboot_on_a1007). The one before it is bit 1, the probe value
            ' copied to the trunk groups.
            If (lngStringLengthCOTrunk > 1) Then
                'String holds suppress_automatic_reboot_on_a1007 as last byte.
                'String holds previous probe retries as second last byte.
                strHold1 = Mid(strReverseOrigFXORingCadenceCOTrunk, lngStringLengthCOTrunk, 1)
                strHold0 = Mid(strReverseOrigFXORingCadenceCOTrunk, lngStringLengthCOTrunk - 1, 1)
                If (StrComp(strHold1, "0", vbTextCompare) = 0) Then
                    bytSuppressAutomaticRebootOnA1007 = 0
                ElseIf (StrComp(strHold1, "1", vbTextCompare) = 0) Then
                    bytSuppressAutomaticRebootOnA1007 = 1
                End If
                rsCP.Edit()
                rsCP.Fields("suppress_automatic_reboot_on_a1007").Value = bytSuppressAutomaticRebootOnA1007
                rsCP.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                If (StrComp(strHold0, "0", vbTextCompare) = 0) Then
                    bytProbeRetriesCOValue = 0
                ElseIf (StrComp(strHold0, "1", vbTextCompare) = 0) Then
                    bytProbeRetriesCOValue = 1
                End If
                ' Drops bits 0 and 1 and keeps the higher bits in the same order.
                strTempNewBinaryCOTrunk = Mid(strReverseOrigFXORingCadenceCOTrunk, 1, lngStringLengthCOTrunk - 2)
                'strTempNewBinaryCOTrunk is building up the binary number for slots 11 through 0.
                bytBit1 = 0
                bytBit2 = 0
                ' bytBit1 and bytBit2 stay 0 on every path, so the rebuilt word is the old one
                ' with bits 0 and 1 cleared. For example, 6 ("110") gives "100", which is 4.
                If (bytProbeRetriesCOValue = 1) Then
                    bytBit2 = 0
                End If
                If (bytSuppressAutomaticRebootOnA1007 = 1) Then
                    bytBit1 = 0
                End If
                strTempNewBinaryCOTrunk = strTempNewBinaryCOTrunk & CStr(bytBit2) & CStr(bytBit1)
                
                'You have to reverse the newly build string.  The string is used in the opposite format
                'it is stored in.
                strTempNewFmt = ""
                lngStrTempLen = Len(strTempNewBinaryCOTrunk)
                While (lngStrTempLen <> 0)
                    strTempNewFmt = strTempNewFmt & Mid(strTempNewBinaryCOTrunk, lngStrTempLen, 1)
                    lngStrTempLen = lngStrTempLen - 1
                End While
                'strTempNewFmt now in an integer.
                intNewFXORingCadenceCOTrunk = 0
                'building up the word in CPInformation
                intNewFXORingCadenceCOTrunk = CInt(Val(Mid(strTempNewFmt, 1, 1)))
                ' Sums each digit times 2^(position - 1) over the reversed string. The loop bound
                ' is the original length, which equals the rebuilt length.
                For intCtrCOTrunk = 2 To lngStringLengthCOTrunk
                    intNewFXORingCadenceCOTrunk = intNewFXORingCadenceCOTrunk + _
                    (Val(Mid(strTempNewFmt, intCtrCOTrunk, 1)) * (2 ^ (intCtrCOTrunk - 1)))
                Next
            End If
            
            ' Every type 1096 trunk group gets the probe bit as
            ' do_not_propagate_orig_cid_to_pa_identity.
            If Not rs.EOF Then
                While Not rs.EOF
                    rs.Edit()
                    rs.Fields("do_not_propagate_orig_cid_to_pa_identity").Value = bytProbeRetriesCOValue
                    rs.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                    rs.MoveNext()
                End While
            End If
        End If
        
        Dim rsCP9786 As Dao.Recordset
        rsCP9786 = dbTgt.OpenRecordset("CpcIPPorts")
        Dim logDTMFDecodingPayloadNum As Integer
        ' A Null dtmf_decoding_payload on the first CpcIPPorts row is set to 96 first, so the
        ' value copied to the SIP translators below is never Null.
        If (IsDBNull(rsCP9786.Fields("dtmf_decoding_payload").Value)) Then
            rsCP9786.Edit()
            rsCP9786.Fields("dtmf_decoding_payload").Value = 96
            rsCP9786.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
        End If
        logDTMFDecodingPayloadNum = rsCP9786.Fields("dtmf_decoding_payload").Value
                    
        'SIPTranslators bit 0 (bit 2 within CPInformation) and 1 (bit 3 within CPInformation) inclusive
        rsSIPTran = dbTgt.OpenRecordset("SIPTranslators")
       
        Dim strSQL As String
        'Find all SIP Translator trunk groups setup in the system, we will need this info to transfer data
        strSQL = "SELECT * FROM SIPTranslators INNER JOIN Devices ON SIPTranslators.device_id = Devices.device_id" & _
        " WHERE Devices.device_type = 1096"
        'create the recordset for the SIP Translator devices
        rsSIPTran.Close()
        rsSIPTran = dbTgt.OpenRecordset(strSQL)
        
        ' This single Edit collects every CPInformation spare-field change below. They are all
        ' written by the one Update after the Range601066 block.
        rsCP.Edit()
        'copy logNetByte60957_601066 (CPInformation) bit 2  SIPTranslators bit 0
        'copy logNetByte60957_601066 (CPInformation) bit 3  SIPTranslators bit 1
        If Range60957_601066 = 1 Then
            If Not rsSIPTran.EOF Then
                While Not rsSIPTran.EOF
                    rsSIPTran.Edit()
                    rsSIPTran.Fields("sip_pg_dtmf_decoding_payload").Value = logDTMFDecodingPayloadNum
                    ' The whole byte is compared with 1. Only the value 1 sets
                    ' do_not_use_outbound_username_in_register and clears spare_byte_data_3, and
                    ' any other value leaves both unchanged.
                    If (logNetByte60957_601066 = 1) Then
                        rsSIPTran.Fields("do_not_use_outbound_username_in_register").Value = 1
                    End If
                    rsSIPTran.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                    rsSIPTran.MoveNext()
                End While
            End If
            'clear the spare bits CPInformation Bit 2 Bit 3
            If (logNetByte60957_601066 = 1) Then
                rsCP.Fields("spare_byte_data_3").Value = 0
            End If
        End If
        
        'for the networking table
        rsNT = dbTgt.OpenRecordset("Networking")
        ' Edits the first Networking row. A byte of 0 or 1 is copied to
        ' check_outgoing_access_for_offnode_devices. Any other value leaves that field as it was,
        ' but spare_byte_data_1 is still cleared.
        If Range51036_601066 = 1 Then
            rsNT.Edit()
            'copy logNetByte51036_601066  CPInformation Bit 0 ==> Networking bit 0
            If (logNetByte51036_601066 = 0) Then
                rsNT.Fields("check_outgoing_access_for_offnode_devices").Value = 0
            ElseIf (logNetByte51036_601066 = 1) Then
                rsNT.Fields("check_outgoing_access_for_offnode_devices").Value = 1
            End If
            rsNT.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
            'clear the relocated bit
            rsCP.Fields("spare_byte_data_1").Value = 0
        End If
        
        If Range51036_601066 = 1 Then
            'clear the unused bit 1
            rsCP.Fields("spare_byte_data_2").Value = 0
        End If
        If Range601063_601066 = 1 Then
            'clear the unused bit 4
            rsCP.Fields("spare_byte_data_4").Value = 0
        End If
        ' When the word had fewer than two binary digits, intNewFXORingCadenceCOTrunk is still 0,
        ' so 0 is stored.
        If Range601066 = 1 Then
            'store the rebuilt word 2
            rsCP.Fields("spare_word_data_2").Value = intNewFXORingCadenceCOTrunk
        End If
        'set the spare_byte data update the record so it can
        rsCP.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
        
        'close all the recordsets
        rsCP9786.Close()
        rsSIPTran.Close()
        rsNT.Close()
        rsCP.Close()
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
    strHandleException = "delta601170"
    ' True from HandleException retries the failing statement. Otherwise pending CPInformation
    ' changes are not written by this step.
    If HandleException(strHandleException) Then Resume
    Resume error_cleanup

error_cleanup:
    On Error Resume Next
    If Not rsCP Is Nothing Then rsCP.Close()
    If Not rs Is Nothing Then rs.Close()
    If Not rsSIPTran Is Nothing Then rsSIPTran.Close()
    If Not rsNT Is Nothing Then rsNT.Close()
    If Not rsCP9786 Is Nothing Then rsCP9786.Close()
    Exit Sub
        
    End Sub
    
End Class
