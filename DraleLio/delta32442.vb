''' <summary>
''' Upgrade step for database version 4, build 42, that changes two settings only when they still
''' hold one specific old value. In the first AVDAPInformation row,
''' additional_recording_playback_gain_trunks goes from 0 to 4. In the first DTMFDetection row,
''' min_level_threshold goes from -25 to -29. Any other stored values are left alone, and one
''' progress increment follows both changes.
''' </summary>
Class delta32442

    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String

        Return "3.2.4.42"

    End Function
    Public Function PertainsToMajorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToMinorVersion() As Integer

        Return 2

    End Function
    Public Function PertainsToDatabaseVersion() As Integer

        Return 4

    End Function
    Public Function PertainsToBuildID() As Integer

        Return 42

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)
        On Error GoTo HandleException

        'Calls Gain logic starts - newly added table as part of cpc spec changes
        Dim nAdditionalRecordingPlaybackGainTrunksDefaultValue As Short
        Dim nAVDAPInformationCurrentValue As Short
        Dim nAdditionalRecordingPlaybackGainTrunks As Short
        Dim rsAVDAPInformation As Microsoft.Office.Interop.Access.Dao.Recordset

        nAdditionalRecordingPlaybackGainTrunks = 4
        nAdditionalRecordingPlaybackGainTrunksDefaultValue = 0
        rsAVDAPInformation = dbTgt.OpenRecordset("AVDAPInformation")
        ' Only the first row is read; an empty table skips this change.
        If rsAVDAPInformation.EOF = False Then
            nAVDAPInformationCurrentValue = CType(rsAVDAPInformation.Fields("additional_recording_playback_gain_trunks").Value, Short)
            ' For example, a stored 0 becomes 4 while a stored 2 is kept, so any value other than
            ' 0 survives.
            If nAVDAPInformationCurrentValue = nAdditionalRecordingPlaybackGainTrunksDefaultValue Then
                rsAVDAPInformation.Edit()
                rsAVDAPInformation.Fields("additional_recording_playback_gain_trunks").Value = nAdditionalRecordingPlaybackGainTrunks
                rsAVDAPInformation.Update()
            End If
        End If
        rsAVDAPInformation.Close()
        rsAVDAPInformation = Nothing
        'Calls Gain logic ends

        'DTMF logic starts
        Dim nMinLevelThresholdDB As Short
        Dim nMinThresholdLevel As Short
        Dim nMinLevelThresholdCurrentDB As Short
        Dim rsDTMFDetection As Microsoft.Office.Interop.Access.Dao.Recordset

        nMinLevelThresholdDB = -29
        nMinThresholdLevel = -25
        rsDTMFDetection = dbTgt.OpenRecordset("DTMFDetection")
        If rsDTMFDetection.EOF = False Then
            nMinLevelThresholdCurrentDB = CType(rsDTMFDetection.Fields("min_level_threshold").Value, Short)
            ' For example, -25 becomes -29, while -20 or an existing -29 is left as is, so running
            ' the step again changes nothing further.
            If nMinLevelThresholdCurrentDB = nMinThresholdLevel Then
                rsDTMFDetection.Edit()
                rsDTMFDetection.Fields("min_level_threshold").Value = nMinLevelThresholdDB
                rsDTMFDetection.Update()
            End If
        End If
        rsDTMFDetection.Close()
        rsDTMFDetection = Nothing
        'DTMF logic ends

        'Increment the Progress
        frController.IncrementProgress()

ExitSub:
        Exit Sub

HandleException:
        ' A True result retries the failing statement; otherwise the method exits without the
        ' remaining changes.
        If HandleException("delta32442") Then Resume
        Resume ExitSub

    End Sub
End Class
