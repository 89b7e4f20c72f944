Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao
Imports System.Math


''' <summary>
''' Holds one task object per meta database setting. Tasks are used late-bound through Object, so
''' members such as m_nMax, Update and m_strFieldName are resolved at run time, and a task lacking
''' one fails only when it is reached.
''' </summary>
Friend Class MetaDatabaseClass
    Public m_rs As DAO.Recordset
    Dim m_colMetaDatabaseTasks As Collection
    Dim m_colValidatableMetaDatabaseTasks As Collection

    Private Sub Class_Initialize_Renamed()
        'Add the classes required to update tables in the Meta Database that deviate from the default values.
        'Please keep each type of Validation grouped in a single collection to facilitate readability and maintainability.
        'Place the class names in the collections in alphabetical order.

        'Validate the Meta database - the classes provide the Max values and other information required 
        'to verify that the source database can fit into destination database.
        'Some Meta database Max values are calculated here; others are in the class.
        'Methods in the metadatabase classes are chosen to be called as needed by m_colMetaDatabaseTasks.
        m_colMetaDatabaseTasks = New Collection
        ' Collection keys must be unique, because Add throws on a duplicate key. The Get functions
        ' below look tasks up by key ("IPVoiceChannels", "SLM4Boards", "StationTrunk"), so
        ' renaming one of those keys breaks them. Keys compare without regard to case, so
        ' "wildcards" also matches "Wildcards".
        m_colMetaDatabaseTasks.Add(New mdAbsPatterns, "AbsPatterns")
        m_colMetaDatabaseTasks.Add(New mdAgentIDs, "AgentIDs")
        m_colMetaDatabaseTasks.Add(New mdAgentIDsPerHG, "AgentIDsPerHG")
        m_colMetaDatabaseTasks.Add(New mdAliases, "Aliases")
        m_colMetaDatabaseTasks.Add(New mdAreaCodes, "AreaCodes")
        m_colMetaDatabaseTasks.Add(New mdBRIBoards, "BRIBoards")
        m_colMetaDatabaseTasks.Add(New mdCallCostFactors, "CallCostFactors")
        m_colMetaDatabaseTasks.Add(New mdCallCostRates, "CallCostRates")
        m_colMetaDatabaseTasks.Add(New mdCallCostTables, "CallCostTables")
        m_colMetaDatabaseTasks.Add(New mdCallKeys, "CallKeys")
        m_colMetaDatabaseTasks.Add(New mdCallLogEntries, "CallLogEntries")
        m_colMetaDatabaseTasks.Add(New mdCallRouteEntries, "CallRouteEntries")
        m_colMetaDatabaseTasks.Add(New mdCallRouteTables, "CallRoutingTables")
        m_colMetaDatabaseTasks.Add(New mdCOS, "COS")
        m_colMetaDatabaseTasks.Add(New mdCOSPatterns, "COSPatterns")
        m_colMetaDatabaseTasks.Add(New mdDialPatterns, "DialPatterns")
        m_colMetaDatabaseTasks.Add(New mdDialRules, "DialRules")
        m_colMetaDatabaseTasks.Add(New mdDNDMessages, "DNDMessages")
        m_colMetaDatabaseTasks.Add(New mdDSPs, "DSPs")
        m_colMetaDatabaseTasks.Add(New mdDSPVersions, "DSPVersions")
        m_colMetaDatabaseTasks.Add(New mdDSSKeymaps, "DSSKeymaps")
        m_colMetaDatabaseTasks.Add(New mdDSSKeys, "DSSKeys")
        m_colMetaDatabaseTasks.Add(New mdEmergency, "Emergency")
        m_colMetaDatabaseTasks.Add(New mdExtendedAreaCodes, "ExtendedAreaCodes")
        m_colMetaDatabaseTasks.Add(New mdExtListExtensions, "ExtListExtensions")
        m_colMetaDatabaseTasks.Add(New mdFacDialRules, "FacDialRules")
        m_colMetaDatabaseTasks.Add(New mdFacilityGroups, "FacilityGroups")
        m_colMetaDatabaseTasks.Add(New mdFarEnd, "FarEnd")
        m_colMetaDatabaseTasks.Add(New mdFeatureCodes, "FeatureCodes")
        m_colMetaDatabaseTasks.Add(New mdForcedACs, "ForcedACs")
        m_colMetaDatabaseTasks.Add(New mdFreezeZones, "FreezeZones")
        m_colMetaDatabaseTasks.Add(New mdHardwareBoards, "HardwareBoards")
        m_colMetaDatabaseTasks.Add(New mdHomeAreaCodes, "HomeAreaCodes")
        m_colMetaDatabaseTasks.Add(New mdHuntGroups, "HuntGroups")
        m_colMetaDatabaseTasks.Add(New mdIPCallConfig, "IPCallConfig")
        m_colMetaDatabaseTasks.Add(New mdIPVoiceChannels, "IPVoiceChannels")
        m_colMetaDatabaseTasks.Add(New mdKeysetKeymaps, "KeysetKeymaps")
        m_colMetaDatabaseTasks.Add(New mdKeysetKeys, "KeysetKeys")
        m_colMetaDatabaseTasks.Add(New mdKeysetVolumes, "KeysetVolumes")
        m_colMetaDatabaseTasks.Add(New mdISDNPorts, "ISDNPorts")
        m_colMetaDatabaseTasks.Add(New mdNearEnd, "NearEnd")
        m_colMetaDatabaseTasks.Add(New mdNetworkGroups, "NetworkGroups")
        m_colMetaDatabaseTasks.Add(New mdNPATableEntries, "NPATableEntries")
        m_colMetaDatabaseTasks.Add(New mdOfficeCodes, "OfficeCodes")
        m_colMetaDatabaseTasks.Add(New mdOffNodeDevices, "OffNodeDevices")
        m_colMetaDatabaseTasks.Add(New mdPagePorts, "PagePorts")
        m_colMetaDatabaseTasks.Add(New mdPageZones, "PageZones")
        m_colMetaDatabaseTasks.Add(New mdPasswords, "Passwords")
        m_colMetaDatabaseTasks.Add(New mdPhantomDevices, "PhantomDevices")
        m_colMetaDatabaseTasks.Add(New mdPNNHyphenEntries, "PNNHyphenEntries")
        m_colMetaDatabaseTasks.Add(New mdPNNHyphenIndices, "PNNHyphenIndices")
        m_colMetaDatabaseTasks.Add(New mdPNNHyphenTables, "PNNHyphenTables")
        m_colMetaDatabaseTasks.Add(New mdPrimaryRateBoards, "PrimaryRateBoards")
        m_colMetaDatabaseTasks.Add(New mdReminderMessages, "ReminderMessages")
        m_colMetaDatabaseTasks.Add(New mdRemoteNodes, "RemoteNodes")
        m_colMetaDatabaseTasks.Add(New mdRouteGroupFACs, "RouteGroupFACs")
        m_colMetaDatabaseTasks.Add(New mdRouteGroups, "RouteGroups")
        m_colMetaDatabaseTasks.Add(New mdSIPGateways, "SIPGateways")
        m_colMetaDatabaseTasks.Add(New mdSIPPeerTrunks, "SIPPeerTrunks")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersGR, "SLCFiltersGR")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersGX, "SLCFiltersGX")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersZF, "SLCFiltersZF")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersRF, "SLCFiltersRF")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersXF, "SLCFiltersXF")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersBFIR, "SLCFiltersBFIR")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersBIIR, "SLCFiltersBIIR")
        m_colMetaDatabaseTasks.Add(New mdSLCFiltersAISN, "SLCFiltersAISN")
        m_colMetaDatabaseTasks.Add(New mdSLM4Boards, "SLM4Boards")
        m_colMetaDatabaseTasks.Add(New mdSLPgmKeys, "SLPgmKeys")
        m_colMetaDatabaseTasks.Add(New mdDesktopOAI, "DesktopOAI")
        m_colMetaDatabaseTasks.Add(New mdLevel2OAI, "Level2OAI")
        m_colMetaDatabaseTasks.Add(New mdMessagePrint, "MessagePrint")
        m_colMetaDatabaseTasks.Add(New mdSMDR, "SMDR")
        m_colMetaDatabaseTasks.Add(New mdSystemMonitor, "SystemMonitor")
        m_colMetaDatabaseTasks.Add(New mdSpeedDialNumbers, "SpeedDialNumbers")
        m_colMetaDatabaseTasks.Add(New mdSPIDs, "SPIDs")
        m_colMetaDatabaseTasks.Add(New mdStandardACs, "StandardACs")
        m_colMetaDatabaseTasks.Add(New mdStationTrunk, "StationTrunk")
        m_colMetaDatabaseTasks.Add(New mdStnFwdPaths, "StnFwdPaths")
        m_colMetaDatabaseTasks.Add(New mdStnPgmKeys, "StnPgmKeys")
        m_colMetaDatabaseTasks.Add(New mdStnSpeedDial, "StnSpeedDial")
        m_colMetaDatabaseTasks.Add(New mdSysFwdPaths, "SysFwdPaths")
        m_colMetaDatabaseTasks.Add(New mdSysFwdPoints, "SysFwdPoints")
        m_colMetaDatabaseTasks.Add(New mdT1Boards, "T1Boards")
        m_colMetaDatabaseTasks.Add(New mdT1Errors, "T1Errors")
        m_colMetaDatabaseTasks.Add(New mdTrunkGroups, "TrunkGroups")
        m_colMetaDatabaseTasks.Add(New mdUserExtLists, "UserExtLists")
        m_colMetaDatabaseTasks.Add(New mdUserGroups, "UserGroups")
        m_colMetaDatabaseTasks.Add(New mdUserDestinations, "UserDestinations")
        m_colMetaDatabaseTasks.Add(New mdUserStepDestinations, "UserStepDestinations")
        m_colMetaDatabaseTasks.Add(New mdWildcardEntries, "WildcardEntries")
        m_colMetaDatabaseTasks.Add(New mdWildcards, "wildcards")

        'If a meta database value is modified at any time during the conversion, it should be added to this collection - 
        'otherwise it should only be in the collection above that is used for validation.
        m_colValidatableMetaDatabaseTasks = New Collection

        ' These are new instances, separate from the ones in m_colMetaDatabaseTasks, so state set
        ' on one is not seen by the other.
        m_colValidatableMetaDatabaseTasks.Add(New mdIPCallConfig, "IPCallConfig")
        m_colValidatableMetaDatabaseTasks.Add(New mdNPATableEntries, "NPATableEntries")

    End Sub

    Public Sub New()
         Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'Once you get rid of the collection, it is swept from the earth.
        m_colMetaDatabaseTasks = Nothing
    End Sub

    Protected Overrides Sub Finalize()
         Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    'MetaDatabaseClass provides methods used to calculate these values.
    Function GetMaxIPVoiceChannels() As Double
        ' Item throws if the key is absent. m_nMax is read late-bound from the task.
        Return m_colMetaDatabaseTasks.Item("IPVoiceChannels").m_nMax
    End Function

    'MetaDatabaseClass provides methods used to calculate these values.
    Function GetSLM4Boards() As Double
        Return m_colMetaDatabaseTasks.Item("SLM4Boards").m_nMax
    End Function

    'MetaDatabaseClass provides methods used to calculate these values.
    Function GetStationTrunkDevices() As Double
        Return m_colMetaDatabaseTasks.Item("StationTrunk").m_nMax
    End Function

    '*** UPDATE ***
    ' Update the MetaDatabase in the target database.
    Sub Update()
        Dim MetaDatabaseTask As Object
        Dim strTable As String
        Dim bWroteWarning As Boolean

        bWroteWarning = False
        ' Edit applies to the current record, which right after opening is the first one.
        If Not m_rs Is Nothing Then m_rs.Close()
        m_rs = m_dbTarget.OpenRecordset("MetaDatabase")

        ' Edit comes before the loop so that every task's Update runs while the record is in edit
        ' mode. The label Done then commits the record with m_rs.Update.
        m_rs.Edit()

        For Each MetaDatabaseTask In m_colMetaDatabaseTasks
            ' A non-empty return names the table whose default limit was exceeded. An empty return
            ' means the value is within the default.
            strTable = MetaDatabaseTask.Update
            ' A warning is raised only when the source is Elderix. For other sources the returned
            ' table name is ignored.
            If strTable <> "" And m_bSourceIsElderix Then
                If m_strLogFile <> "" Then
                    m_ioLogFile.WriteLine(vbCrLf & "WARNING: Meta database default limit exceeded for " & strTable & vbCrLf)
                End If
                bWroteWarning = True
            End If
            ' Abort skips the remaining tasks but still reaches Done, so values already set on the
            ' record are saved.
            If m_bAbort Then
                GoTo Done
            End If
        Next MetaDatabaseTask

        ' Only one summary message goes to the pipe, however many tables exceeded their defaults.
        ' Per-table details are written only when a log file is set.
        If bWroteWarning Then
            WriteToPipe("WARNING", "One or more meta database values exceeds the 5000 CP maximum and may cause problems." & "&#x0a;" & "Review the log file for details and make any necessary changes prior to restoring the database.")
        End If

Done:
        m_rs.Update()

    End Sub

    '*** VALIDATE ***
    ' Check to ensure that the contents of the source database can fit in the destination database.
    Public Function Validate() As Boolean
        Dim MetaDatabaseTask As Object
        Dim rs As Recordset
        Dim strTxt As String
        Dim bOK As Boolean

        bOK = True

        ' The source MetaDatabase record supplies the values compared against each task's maximum.
        If Not m_rs Is Nothing Then m_rs.Close()
        m_rs = m_dbSource.OpenRecordset("MetaDatabase")

        'For each metaDatabaseClass field to validate,
        For Each MetaDatabaseTask In m_colValidatableMetaDatabaseTasks

            'Compare the Meta database Version numbers against the target Meta Database version numbers.
            If ((m_majorTgtVersion > MetaDatabaseTask.m_nMajorVersion) Or ((m_majorTgtVersion = MetaDatabaseTask.m_nMajorVersion) And ((m_minorTgtVersion > MetaDatabaseTask.m_nMinorVersion) Or ((m_minorTgtVersion = MetaDatabaseTask.m_nMinorVersion) And (m_dbTgtVersion >= MetaDatabaseTask.m_nDBVersion))))) Then

                'If Meta database tasks don't allow values greater than the target Default value and
                'If the source database's Meta database value is greater than the target's allowed MAX value
                If ((Not MetaDatabaseTask.m_bOKGreaterThanDefault) And (m_rs.Fields(MetaDatabaseTask.m_strFieldName).Value > MetaDatabaseTask.m_nMax)) Then
                    ' Only rows returned by the task's own select string are counted against its
                    ' maximum.
                    rs = m_dbSource.OpenRecordset(MetaDatabaseTask.m_strSelectString)
                    If Not rs.EOF Then
                        ' For these tasks, any returned row is a failure in itself, since it lies
                        ' beyond the allowed positions.
                        If MetaDatabaseTask.m_bExistUnequipped Then
                            WriteWarningToPipeAndLog("The database to be converted has at least one " & MetaDatabaseTask.m_strDescription & " entry defined in a position beyond the maximum allowed in the destination system." & "&#x0a;" & " All defined " & MetaDatabaseTask.m_strDescription & " entries must reside in positions 1 through " & MetaDatabaseTask.m_nMax & " before the database can be converted.")
                            bOK = False
                        Else
                            ' MoveLast is needed because DAO RecordCount reflects only the rows
                            ' visited so far. Without it the count would usually be 1 and the
                            ' check would pass.
                            rs.MoveLast()
                            If rs.RecordCount > MetaDatabaseTask.m_nMax Then
                                ' For example, 120 entries with a maximum of 100 reports 20 to
                                ' remove. &#x0a; is the line-feed character reference used in pipe
                                ' messages.
                                WriteWarningToPipeAndLog("The database to be converted has " & CStr(rs.RecordCount) & " " & MetaDatabaseTask.m_strDescription & ", but the maximum allowed in the destination system is " & MetaDatabaseTask.m_nMax & "." & "&#x0a;" & (rs.RecordCount - MetaDatabaseTask.m_nMax) & " " & MetaDatabaseTask.m_strDescription & " must be removed from the database before it can be converted.")
                                bOK = False
                            End If
                        End If
                    End If
                    rs.Close()
                End If
            End If
            ' A failure does not stop the loop, so every overflow is reported in one run. Only
            ' abort ends the loop early.
            If m_bAbort Then
                Exit For
            End If
        Next MetaDatabaseTask

        'Display warning messages and log them, if necessary.
        If Not bOK Then
            strTxt = "The conversion has been aborted. Please make the required modifications to the database and try again."
            WriteToPipe("EXCEPTION", strTxt)
            If m_strLogFile <> "" Then
                m_ioLogFile.WriteLine(vbCrLf & strTxt & vbCrLf)
            End If
        End If

        Return bOK

    End Function

End Class
