' Serves database tasks through one entry point. InitializeDatabase stores the database file name
' and creates the DAO engine. Each DoTask call then opens that file inside a transaction on the
' engine's first workspace and hands the open database to a handler object chosen by task id and,
' for device tasks, by folder area. When the handler finishes, DoTask commits and closes the
' database. A failing task shows a message box, rolls the transaction back and returns the error
' number. The private flavor routines copy tables from other .mdb files in the same folder as the
' open database, then apply the column defaults listed in the FieldDefaults table.
Imports Microsoft.Office.Interop.Access.Dao


Public Class DBServer
    Implements _DBServer

    ''' <summary>
    ''' File path given to InitializeDatabase. DoTask opens it again at the start of every task
    ''' except logoff.
    ''' </summary>
    Private m_DatabaseName As String
    ''' <summary>
    ''' Holds the database opened for the current task. It is closed after the commit but the
    ''' reference stays, so it is usable only between the open and the close in DoTask. The flavor
    ''' routines read and change this same object, so they need it open.
    ''' </summary>
    Private m_dbDatabase As Database

    ''' <summary>
    ''' Only records the name; the file is not opened here, so a bad path first shows up as an error
    ''' in DoTask. Each call replaces the engine in DAODBEngine_definst with a new one, and DoTask
    ''' and UpdateDatabase both open databases through it. Returns True, or False after the error
    ''' has been shown.
    ''' </summary>
    Public Function InitializeDatabase(ByRef DatabaseName As String, ByVal boolInitializeFlavor As Boolean) As Boolean Implements _DBServer.InitializeDatabase
        On Error GoTo ErrHndlr

        m_DatabaseName = DatabaseName
        DAODBEngine_definst = New DBEngine
        InitializeDatabase = True
ErrHndlrExit:
        Exit Function
ErrHndlr:
        ' Error path: the user sees the message and the caller gets False. Resume clears the error
        ' state before the function leaves.
        ErrorMessageBox()
        InitializeDatabase = False
        Resume ErrHndlrExit
    End Function

    ''' <summary>
    ''' Runs one task and returns the handler's result code. Some cases call no handler and so
    ''' return 0: logoff, device-specific settings, the agent id area, the reroute entry areas, and
    ''' a board index request whose folder area is not a board area. On any error the result is
    ''' Err.Number, set after the transaction has been rolled back.
    ''' </summary>
    Public Function DoTask(ByVal lTaskId As Integer, ByVal lFolderType As Integer, ByRef arrTaskData As Object) As Integer Implements _DBServer.DoTask
        Dim lDeviceID As Integer
        Dim nShortTemp As Short
        Dim nOldOrder As Short
        Dim nNewOrder As Short
        Dim i As Short
        Dim nOri As Short
        Dim nDest As Short
        Dim nListFolder As Short
        Dim sSql As String
        Dim oFolder As Object
        Dim rs As Recordset

        On Error GoTo ErrHndlr

        ' Logoff neither opens the database nor starts a transaction. The same test before the
        ' commit keeps the begin and the commit paired for every other task.
        If lTaskId <> AcsTaskId.kTaskLogoff Then
            ' InitializeDatabase must have run first, since it creates the engine used here. The
            ' transaction begins first, so a database that cannot be opened is rolled back and its
            ' error returned like any other.
            DAODBEngine_definst.Workspaces(0).BeginTrans()
            m_dbDatabase = DAODBEngine_definst.OpenDatabase(m_DatabaseName)
        End If

        ' Narrowed once for the handlers that take a Short area code. This runs before the task is
        ' chosen, so a folder type outside the Short range raises an overflow for any task id and
        ' goes to the error handler.
        nListFolder = Int(lFolderType)
        ' Each branch builds a new handler and calls it late-bound through the Object variable,
        ' passing the task id on, so one handler class can serve several task ids. All handlers
        ' get the same open database and run inside this task's transaction, so their writes
        ' commit or roll back together.
        Select Case lTaskId
            Case AcsTaskId.kTaskGetAllRecords
                oFolder = New OfficeCodes
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)
            Case AcsTaskId.kTaskGetChangeRecords
                oFolder = New OfficeCodes
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetBoardData
                oFolder = New Board
                ' Board takes the area code as a Short, so lFolderType is narrowed here. BriPort,
                ' T1Port and the board index lookups below follow the same pattern.
                nShortTemp = Int(lFolderType)
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nShortTemp, arrTaskData)

            Case AcsTaskId.kTaskGetSpeedDialData
                oFolder = New SpeedDial
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetLoginIDData
                oFolder = New AccountCodes
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetCallRoutingData
                oFolder = New CallRoutingEntry
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetKeyMapData, AcsTaskId.kTaskSaveKeyMapData
                oFolder = New KeyMap
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetIPVCPhoneSetData, AcsTaskId.kTaskSaveIPVCPhoneSetData
                oFolder = New IPCallConfiguration
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetGatewayData, AcsTaskId.kTaskSaveGatewayData
                oFolder = New SIPGateway
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetEchoCancellerConfigData, AcsTaskId.kTaskSaveEchoCancellerConfigData
                oFolder = New EchoCancellerConfig
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetSpidDnTei, AcsTaskId.kTaskSaveSpidDnTei
                oFolder = New SpidDnTei
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetOfficeData, AcsTaskId.kTaskInitializeOfficeData, AcsTaskId.kTaskSaveNewOfficeData, _
                AcsTaskId.kTaskDeleteOfficeData, AcsTaskId.kTaskSaveOfficeData
                oFolder = New Users
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskInitializeData, AcsTaskId.kTaskSaveNewData
                oFolder = New GenericTable
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetBriPortData, AcsTaskId.kTaskSaveBriPortData
                oFolder = New BriPort
                nShortTemp = Int(lFolderType)
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nShortTemp, arrTaskData)

            Case AcsTaskId.kTaskGetFTTData, AcsTaskId.kTaskSaveFTTData
                oFolder = New T1Port
                nShortTemp = Int(lFolderType)
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nShortTemp, arrTaskData)

            Case AcsTaskId.kTaskGetBoardIndex, AcsTaskId.kTaskGetBoardIndexByDescription
                ' Only the listed board areas reach Board. Any other area for these two task ids
                ' matches nothing, so an empty transaction is committed and 0 is returned.
                Select Case lFolderType

                    Case FolderAreaCodes.kELDERIXBoardArea, _
                        FolderAreaCodes.kLANBoardArea, _
                        FolderAreaCodes.kModemPoolBoardArea, _
                        FolderAreaCodes.kWANBoardArea, _
                        FolderAreaCodes.kWSBoardArea, _
                        FolderAreaCodes.kDIPBoardArea, _
                        FolderAreaCodes.kDIPClockRTBoardArea, _
                        FolderAreaCodes.kPSTNBoardArea, _
                        FolderAreaCodes.kIPResourceBoardArea
                        '!!!Temporary code to handle DIP analogic sets
                        oFolder = New Board
                        nShortTemp = Int(lFolderType)
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nShortTemp, arrTaskData)
                End Select

            Case AcsTaskId.kTaskGetMailboxIndex, AcsTaskId.kTaskGetMailboxIndexByDescription
                oFolder = New Mailbox
                ' Mailbox is given the narrowed nListFolder here, as in the device branches below.
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

            Case AcsTaskId.kTaskGetTrunkDescription
                oFolder = New ReorderEntries
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskUpdateDeviceHWAddress
                oFolder = New UpdateDeviceHWAddress
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetFirstDeviceOfClass, AcsTaskId.kTaskGetChassisBoard, _
                AcsTaskId.kTaskGetDeviceData, AcsTaskId.kTaskSaveDeviceData, _
                AcsTaskId.kTaskInsertDevice, AcsTaskId.kTaskDeleteDevice, _
                AcsTaskId.kTaskGetAllCorIDs, AcsTaskId.kTaskGetAllPilotNos
                ' Device tasks choose their handler from the folder area. An area not listed ends
                ' in Case Else, which raises an error and rolls the whole task back.
                Select Case lFolderType

                    Case FolderAreaCodes.kAnalogPortArea
                        oFolder = New PagePort
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kZoneArea
                        oFolder = New PageZone
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kAnalogTrunkArea, _
                        FolderAreaCodes.kAnalogTrunkCardArea, _
                        FolderAreaCodes.kCompassCircuitArea, _
                        FolderAreaCodes.kFaxCircuitArea, _
                        FolderAreaCodes.kXNETCircuitArea, _
                        FolderAreaCodes.kDigitalTrunkArea, _
                        FolderAreaCodes.kInterconnectedArea, _
                        FolderAreaCodes.kCDNetArea, _
                        FolderAreaCodes.kIPNETArea

                        oFolder = New Trunk
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kDigitalStationArea, _
                        FolderAreaCodes.kDigitalStationCardArea, _
                        FolderAreaCodes.kDigitalPhoneArea, _
                        FolderAreaCodes.kSetDeviceArea, _
                        FolderAreaCodes.kDigitalDeskArea, _
                        FolderAreaCodes.kProcessorStationArea, _
                        FolderAreaCodes.kCDVoiceProcessorStationArea, _
                        FolderAreaCodes.kLegacyEncorePhoneSetArea, _
                        FolderAreaCodes.kReceptionStationArea
                        oFolder = New Station
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kVoiceMailPortArea, _
                        FolderAreaCodes.kAutoAttendantPortArea, _
                        FolderAreaCodes.kVoiceProcessorPortArea

                        oFolder = New Mailbox
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kHuntGroupArea
                        oFolder = New HuntGroup
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kAgentIDArea
                        ' Calls a module routine instead of a handler object and passes only the
                        ' first and third elements of arrTaskData. Nothing is assigned to DoTask,
                        ' so this task returns 0.
                        ChangeExtension.ChangeExtensions(m_dbDatabase, arrTaskData(0), arrTaskData(2))

                    Case FolderAreaCodes.kGroupListArea, _
                        FolderAreaCodes.kModularGroupListArea
                        oFolder = New GroupList
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kCOIPArea, _
                        FolderAreaCodes.kCO2WireArea, _
                        FolderAreaCodes.kCO4WireArea, _
                        FolderAreaCodes.kCODChassisArea, _
                        FolderAreaCodes.kCOPRIArea, _
                        FolderAreaCodes.kXNETArea
                        oFolder = New UserExtensionList
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kRouteGroupArea
                        oFolder = New RouteGroup
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kRerouteEntriesFromArea, _
                        FolderAreaCodes.kRerouteEntriesToArea
                        'Normally, when ACS updates a device reference, it will update all
                        'references to that object.  However, for actions in which only one
                        'reference for an object needs to be updated, this case is executed.
                        For i = 0 To UBound(arrTaskData, 1)
                            ' Here arrTaskData is two-dimensional. Each row holds a device id, a
                            ' new position and an old position, counted from 0. All rows run in
                            ' this one transaction, so a failure in any row undoes them all.
                            lDeviceID = arrTaskData(i, 0)
                            nNewOrder = arrTaskData(i, 1)
                            nOldOrder = arrTaskData(i, 2)
                            ' Reads this device's route set rows sorted by order, so each row's
                            ' position in the recordset follows its order. A new recordset is
                            ' opened for every row of arrTaskData, so each row sees the changes
                            ' made by the rows before it in the same transaction.
                            sSql = "SELECT * FROM SIPRouteSets WHERE SIPRouteSets.device_id = " & lDeviceID & " ORDER BY SIPRouteSets.order;"
                            rs = m_dbDatabase.OpenRecordset(sSql)

                            With rs
                                ' In both branches the row found at position nOldOrder ends at
                                ' position nNewOrder, and the rows between shift by one.
                                If nNewOrder < nOldOrder Then
                                    ' Moving to the last row also makes RecordCount count every
                                    ' row, which DAO does not promise for a freshly opened
                                    ' recordset.
                                    .MoveLast()
                                    ' Steps back RecordCount - 1 - nOldOrder rows to reach
                                    ' position nOldOrder. For an in-range nOldOrder the loop
                                    ' leaves nOri equal to nOldOrder.
                                    For nOri = rs.RecordCount - 1 To nOldOrder + 1 Step -1
                                        ' Example: with five rows and nOldOrder 4, the loop runs
                                        ' from 4 to 5 with Step -1, so it never runs and the last
                                        ' row itself is the one parked.
                                        .MovePrevious()
                                    Next nOri

                                    ' Parks the moving row at order 0, so the neighbour that
                                    ' shifts can take its old number without two rows sharing it.
                                    .Edit()
                                    .Fields("Order").Value = 0
                                    .Update()

                                    ' Steps to the row just before the parked one, which is the
                                    ' first row that must shift.
                                    .MovePrevious()
                                    ' Rows from position nOldOrder - 1 back to nNewOrder each move
                                    ' up one order number. Example: orders 1..5, nNewOrder 1,
                                    ' nOldOrder 3. The row with order 4 is parked, orders 3 and 2
                                    ' become 4 and 3, and the parked row gets 2.
                                    While nOri <> nNewOrder
                                        .Edit()
                                        .Fields("Order").Value = .Fields("order").Value + 1
                                        .Update()
                                        .MovePrevious()
                                        nOri = nOri - 1
                                    End While

                                    ' The cursor has moved, so this walks back to position
                                    ' nOldOrder again to reach the parked row.
                                    .MoveLast()
                                    For nOri = rs.RecordCount - 1 To nOldOrder + 1 Step -1
                                        .MovePrevious()
                                    Next nOri
                                    .Edit()
                                    ' Writing nNewOrder + 1 treats stored orders as one above the
                                    ' 0-based position.
                                    .Fields("Order").Value = nNewOrder + 1
                                    .Update()
                                Else
                                    ' A fresh recordset starts on its first row, so nOldOrder
                                    ' MoveNext calls reach position nOldOrder and leave nOri equal
                                    ' to nOldOrder. Equal positions also land in this branch; the
                                    ' row is then only rewritten with order nNewOrder + 1.
                                    For nOri = 0 To nOldOrder - 1
                                        .MoveNext()
                                    Next nOri

                                    ' Computed before the cursor moves. The last write in this
                                    ' branch stores it in the parked row.
                                    nDest = nNewOrder + 1

                                    ' Same parking step as the other branch. The row keeps order 0
                                    ' until the rows after it have shifted down.
                                    .Edit()
                                    .Fields("Order").Value = 0
                                    .Update()

                                    .MoveNext()
                                    ' Rows from nOldOrder + 1 to nNewOrder each drop one order
                                    ' number. Example: orders 1..5, nNewOrder 3, nOldOrder 1.
                                    ' Order 2 is parked, 3 and 4 become 2 and 3, and the parked
                                    ' row gets 4. Positions must lie within 0 to RecordCount - 1.
                                    ' A move past the last row leaves no current record, the next
                                    ' Edit raises, and the whole task rolls back.
                                    While nOri <> nNewOrder
                                        .Edit()
                                        .Fields("Order").Value = .Fields("order").Value - 1
                                        .Update()
                                        .MoveNext()
                                        nOri = nOri + 1
                                    End While

                                    ' Walks forward from the first row by count. Positions, not
                                    ' the changed order values, locate the parked row.
                                    .MoveFirst()
                                    For nOri = 0 To nOldOrder - 1
                                        .MoveNext()
                                    Next nOri
                                    .Edit()
                                    .Fields("Order").Value = nDest
                                    .Update()
                                    ' This move has no effect on later rows, because the next row
                                    ' of arrTaskData opens a new recordset.
                                    .MoveNext()
                                End If
                            End With
                        Next i

                    Case FolderAreaCodes.kPublicChargePlanArea
                        oFolder = New FacilityGroup
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kPilotDirectoryArea, _
                        FolderAreaCodes.kCorIdDirectoryArea, _
                        FolderAreaCodes.kFusionDirectoryArea, _
                        FolderAreaCodes.kLDAPSyncDirectoryArea, _
                        FolderAreaCodes.kADUserSyncDirectoryArea, _
                        FolderAreaCodes.kProfileNo1Area, _
                        FolderAreaCodes.kProfileNo2Area, _
                        FolderAreaCodes.kProfileNo3Area, _
                        FolderAreaCodes.kProfileNo4Area, _
                        FolderAreaCodes.kProfileNo5Area, _
                        FolderAreaCodes.kProfileNo6Area, _
                        FolderAreaCodes.kSpeedDirectoryArea, _
                        FolderAreaCodes.kOffNodeDeviceArea, _
                        FolderAreaCodes.kOffNodeBoardArea, _
                        FolderAreaCodes.kNetworkVoiceMailArea, _
                        FolderAreaCodes.kNetworkGroupDirectoryArea, _
                        FolderAreaCodes.kSystemSpeedDirectoryArea, _
                        FolderAreaCodes.kStationSpeedDirectoryArea
                        oFolder = New OffNodeDevice
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kRiasArea
                        oFolder = New Node
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kAgentIDSetDeviceArea
                        oFolder = New AgentID
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kAXSGRoomsArea, _
                        FolderAreaCodes.kAXSGBackupRoomsArea, _
                        FolderAreaCodes.kAXSGNonIRLPhonesArea, _
                        FolderAreaCodes.kAXSGPhonesArea, _
                        FolderAreaCodes.kAXSGMainStationsArea, _
                        FolderAreaCodes.kAXSGBackupStationsArea, _
                        FolderAreaCodes.kAXSGClustersArea, _
                        FolderAreaCodes.kAXSGTrunksArea
                        oFolder = New Application
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kFaxDocumentArea
                        oFolder = New FaxDocument
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kInitialRoutesArea, _
                        FolderAreaCodes.kAlternateRoutesArea, _
                        FolderAreaCodes.kBackupRoutesArea

                        oFolder = New TrunkGroup
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kDigitTranslationArea
                        oFolder = New DigitTranslationNode
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kAVDAPNodeArea
                        oFolder = New NodeAVDAP
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kFeatureCodeArea
                        oFolder = New FeatureCode
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kDssDeviceArea
                        oFolder = New Dss
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kIPConnectionArea
                        oFolder = New IPConnection
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kIPConnectionGroupArea
                        oFolder = New IPConnectionGroup
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kNetworkGroupArea
                        oFolder = New NetworkGroup
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kSIPPeerArea
                        oFolder = New SIPPeer
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kSIPTrunkArea
                        oFolder = New SIPTrunk
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kSIPPhoneArea
                        oFolder = New SIPPhone
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kSIPVMFeedArea, FolderAreaCodes.kSIPVMIMAPArea
                        oFolder = New SIPMailbox
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kSIPFaxArea, _
                        FolderAreaCodes.kSIPFax2WayArea, _
                        FolderAreaCodes.kSIPeVMArea, _
                        FolderAreaCodes.kSIPSpeechMiningArea, _
                        FolderAreaCodes.kSIPPagingAdapterArea, _
                        FolderAreaCodes.kSIPPagingGroupArea, _
                        FolderAreaCodes.kSIPAutoAttendantArea
                        oFolder = New SIPApplication
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kMailboxNotificationArea, FolderAreaCodes.kMailboxGreetingArea, _
                        FolderAreaCodes.kVoicePortalArea
                        oFolder = New VoicePortal
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case FolderAreaCodes.kSIPCOSArea
                        ' The class-of-service area shares the SIPPeer handler with kSIPPeerArea;
                        ' the handler gets the area code in nListFolder.
                        oFolder = New SIPPeer
                        DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nListFolder, arrTaskData)

                    Case Else
                        ' Goes to ErrHndlr like any other error: the message box is shown, the
                        ' task is rolled back and this error number is returned.
                        Err.Raise(vbObjectError + 2, "DBServer.DoTask", "Unrecognize Device Type!")
                End Select
            ' The T1 port get and save tasks, and the FTT tasks above, all go to T1Port with the
            ' narrowed area code.
            Case AcsTaskId.kTaskGetT1PortData
                oFolder = New T1Port
                nShortTemp = Int(lFolderType)
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nShortTemp, arrTaskData)

            Case AcsTaskId.kTaskGetGlobalData
                oFolder = New VoiceProcessor
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)
            Case AcsTaskId.kTaskSaveT1PortData
                oFolder = New T1Port
                nShortTemp = Int(lFolderType)
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, nShortTemp, arrTaskData)

            ' Logoff does nothing here. No database was opened for it, so the commit step below is
            ' skipped as well.
            Case AcsTaskId.kTaskLogoff
            ' This task id is matched, so it is not reported as invalid. Nothing runs, the empty
            ' transaction is committed and 0 is returned.
            Case AcsTaskId.kTaskGetDeviceSpecificSettings
            Case AcsTaskId.kTaskGetMOHProfileData, AcsTaskId.kTaskSaveMOHProfileData
                oFolder = New MoHProfile
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)
            Case AcsTaskId.kTaskGetMoHFileData, AcsTaskId.kTaskSaveMoHFileData
                oFolder = New FileBasedMOH
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskInsertSystemAccount, AcsTaskId.kTaskDeleteSystemAccount
                oFolder = New SystemAccount
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetScheduledConferenceData, AcsTaskId.kTaskSaveScheduledConferenceData
                oFolder = New Conference
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskInsertPhoneApplication, AcsTaskId.kTaskDeletePhoneApplication
                oFolder = New PhoneApplication
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskInsertDHCPServer
                oFolder = New DHCPServer
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetAllScheduleNumbers
                ' GenericTable also serves the initialize and save-new data tasks above. The task
                ' id tells it which work to do.
                oFolder = New GenericTable
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskInsertIPConnection
                ' DHCPServer serves this task id as well as the DHCP insert, time zone offset and
                ' IP connection tasks. It tells them apart by the task id it receives.
                oFolder = New DHCPServer
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetHostOfficeTimeZoneOffset
                oFolder = New DHCPServer
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case AcsTaskId.kTaskGetIPConnectionData, AcsTaskId.kTaskSaveIPConnectionData, _
                AcsTaskId.kTaskGetBoardRelatedIPConnectionSlots
                oFolder = New DHCPServer
                DoTask = oFolder.DoTask(m_dbDatabase, lTaskId, lFolderType, arrTaskData)

            Case Else
                ' Any task id not listed is rejected here, before anything has been committed.
                Err.Raise(vbObjectError + 1, "DBServer", "Invalid task id is specified")
        End Select

        If lTaskId <> AcsTaskId.kTaskLogoff Then
            ' Reached only when no error was raised. The commit makes every handler's changes in
            ' this task permanent. Closing the database leaves m_dbDatabase referring to a closed
            ' database until the next task reopens it.
            DAODBEngine_definst.Workspaces(0).CommitTrans()
            m_dbDatabase.Close()
        End If

ErrHndlrExit:
        ' Runs on both the normal path and the error path, and releases the handler object.
        oFolder = Nothing

        Exit Function
ErrHndlr:
        ' On failure the user sees the message, the caller gets the error number, and every change
        ' made so far in this task is undone by the rollback.
        ErrorMessageBox()
        DoTask = Err.Number
        DAODBEngine_definst.Workspaces(0).Rollback()
        Resume ErrHndlrExit
    End Function

    ''' <summary>
    ''' Needs m_dbDatabase open. When copyTables is set, it finds the product and language source
    ''' files, reads the local database version and copies each source's tables in, product first
    ''' and then language. A table present in both files therefore ends with the language file's
    ''' rows. Field defaults are applied in every case, and any error is raised again to the caller
    ''' with the same number.
    ''' </summary>
    Private Sub InitializeFlavor(ByRef copyTables As Boolean, ByRef defaultMarkedFields As Boolean)
        On Error GoTo ErrHndlr

        Dim nDBVersion As Integer
        Dim sProductDbName As String
        Dim sLanguageDbName As String

        sProductDbName = ""
        sLanguageDbName = ""

        If (copyTables) Then
            GetDatabaseNames(sProductDbName, sLanguageDbName)

            ' This local version is the number that each source file must match in UpdateDatabase.
            With m_dbDatabase.OpenRecordset("VersionDatabase")
                nDBVersion = .Fields("Version").Value
                .Close()
            End With

            UpdateDatabase(nDBVersion, sProductDbName)
            UpdateDatabase(nDBVersion, sLanguageDbName)
        End If

        ' Runs after the copy, so the defaults are set on tables whose rows have just been
        ' replaced.
        SetFieldDefaults(defaultMarkedFields)
ErrHndlrExit:
        Exit Sub
ErrHndlr:
        Err.Raise(Err.Number)
    End Sub

    ''' <summary>
    ''' Reads the Version field of the VersionCP table, keeps only the bits in a fixed mask and maps
    ''' the result to a product file name. Only the masked value 655360 is handled; any other value
    ''' ends in Err.Raise, so neither name is set. The language file name is fixed and is set only
    ''' after the product check passes.
    ''' </summary>
    Private Sub GetDatabaseNames(ByRef productDbName As String, ByRef languageDbName As String)
        Dim productFamilyCode As Integer
        Dim nDBVersion As Integer

        With m_dbDatabase.OpenRecordset("VersionCP")
            nDBVersion = .Fields("Version").Value
            .Close()
        End With

        ' And on two Integers is a bitwise AND, so only the bits set in the mask survive into
        ' productFamilyCode.
        productFamilyCode = (-29364224 And nDBVersion)

        Select Case productFamilyCode
            Case 655360
                productDbName = "ELDERIX 5.0, USA.mdb"
            Case Else
                Err.Raise(Err.Number)
        End Select

        languageDbName = "American English.mdb"
    End Sub

    ''' <summary>
    ''' Replaces the contents of each local table with the rows of the same-named table in
    ''' sourceDbName. That file must sit in the same folder as the open database and carry the same
    ''' VersionDatabase version. Only tables that already exist locally are filled: source tables
    ''' with no local match are skipped, and no table is created or has its columns changed.
    ''' </summary>
    Private Sub UpdateDatabase(ByRef remoteVersion As Integer, ByRef sourceDbName As String)
        Dim i As Integer
        Dim tdError As TableDef
        Dim tdFlavor As TableDef
        Dim rsError As Recordset
        Dim rsFlavor As Recordset
        Dim dbFlavor As Database
        Dim sDBFlavor As String

        ' GetPath keeps the folder with its trailing backslash, so the file name can be appended
        ' directly. For a bare database name with no folder, the result is sourceDbName alone.
        sDBFlavor = GetPath(m_dbDatabase.Name).ToString() & sourceDbName
        dbFlavor = DAODBEngine_definst.OpenDatabase(sDBFlavor)
        rsFlavor = dbFlavor.OpenRecordset("VersionDatabase")
        ' A version mismatch raises before any table is touched. With no handler in this sub, the
        ' error goes to InitializeFlavor, which raises it again.
        If rsFlavor.Fields("Version").Value <> remoteVersion Then
            Err.Raise(Err.Number)
        End If

        rsFlavor.Close()
        rsFlavor = Nothing

        ' From here on, every error is skipped and execution goes on with the next statement. The
        ' Err.Number check after the TableDefs lookup is what detects a missing local table.
        On Error Resume Next

        For Each tdFlavor In dbFlavor.TableDefs
            ' Leaves out the version table, so the local one keeps its own row. Also leaves out
            ' any table carrying the DAO dbSystemObject attribute bits.
            If tdFlavor.Name <> "VersionDatabase" And ((tdFlavor.Attributes And &H80000002) = 0) Then

                ' Looking up a name that is not in TableDefs raises an error, which Resume Next
                ' turns into a nonzero Err.Number.
                tdError = m_dbDatabase.TableDefs(tdFlavor.Name)
                If Err.Number = 0 Then
                    rsError = tdError.OpenRecordset()

                    'Delete all current records in the database table
                    Do While Not rsError.EOF
                        ' Delete leaves the cursor on the deleted row; MoveNext then goes to the
                        ' following row, until EOF ends the loop.
                        rsError.Delete()
                        rsError.MoveNext()
                    Loop

                    rsFlavor = tdFlavor.OpenRecordset()
                    Do While Not rsFlavor.EOF
                        rsError.AddNew()

                        'Add records to the database table
                        For i = 0 To rsError.Fields.Count - 1
                            ' Fields are copied by position, not by name, and the count comes from
                            ' the local table. Both tables therefore need the same columns in the
                            ' same order for the values to land in the right fields.
                            rsError.Fields(i).Value = rsFlavor.Fields(i).Value
                        Next i

                        rsError.Update()
                        rsFlavor.MoveNext()
                    Loop
                    rsError.Close()
                    rsFlavor.Close()
                Else
                    Err.Clear()
                End If
            End If
        Next tdFlavor

        dbFlavor.Close()
        dbFlavor = Nothing
    End Sub

    ''' <summary>
    ''' Example: for C:\data\main.mdb the scan starts at the last character and moves back to the
    ''' backslash at position 8, returning C:\data\. With no backslash the scan stops at 0 and an
    ''' empty string is returned. If the second-to-last character is a colon, the scan is skipped
    ''' and the whole name is returned.
    ''' </summary>
    Private Function GetPath(ByRef strName As String)
        'GetPath - parses the path off the database name.  If it fails to find
        'a path, GetPath returns nothing so FlavorImaging still works if ACS
        'is run from the same directory
        Dim i As Short

        i = Len(strName)
        If (Mid(strName, i - 1, 1) <> ":") Then
            While (Mid(strName, i, 1) <> "\")
                i = i - 1
                If i = 0 Then
                    Exit While
                End If
            End While
        End If
        GetPath = Left(strName, i)
    End Function

    Private Sub SetFieldDefaults(ByRef defaultMarkedFields As Boolean)
        'SetFieldDefaults - once the tables and columns have been copied, defaults
        'also need to be imaged.  This procedure sets field defaults as specified
        'in the table FieldDefaults.  While running, the user can set flags to
        'force current field defaults to be set to the default.  See the table
        'FieldDefaults for more details
        On Error GoTo Intercept

        Dim rsDefaults As Recordset
        Dim sErrMsg As String

        ' Opened forward-only, since each row is read once, in order.
        rsDefaults = m_dbDatabase.OpenRecordset("FieldDefaults", RecordsetTypeEnum.dbOpenForwardOnly)
        With rsDefaults
            Do While Not .EOF
                ' With defaultMarkedFields False, every row is applied; with True, only rows whose
                ' default_different_flag is set. Example: a row whose flag is False is skipped
                ' only when defaultMarkedFields is True.
                If (.Fields("default_different_flag").Value Or Not defaultMarkedFields) Then
                    If .Fields("default_expression").Value = "" Then
                        ' An empty expression is stored as a pair of double-quote characters, the
                        ' expression for an empty string, rather than as an empty DefaultValue.
                        m_dbDatabase.TableDefs(.Fields("table_name")).Fields(.Fields("field_name")).DefaultValue = Chr(34) & Chr(34)
                    Else
                        m_dbDatabase.TableDefs(.Fields("table_name")).Fields(.Fields("field_name")).DefaultValue = .Fields("default_expression")
                    End If
                End If
                .MoveNext()
            Loop
            .Close()
        End With
        Exit Sub

Intercept:
        ' Each failing row is reported with its table and field names. Resume Next then continues
        ' with the statement after the one that failed, so one bad entry does not stop the
        ' remaining rows.
        sErrMsg = "Run-time error '" & Str(Err.Number) & "':" & vbCrLf & vbLf & Err.Description
        sErrMsg = sErrMsg & "  Table/Field:  " + rsDefaults.Fields("table_name").Value + "/" + rsDefaults.Fields("field_name").Value
        MsgBox(sErrMsg & "!  Source: " & Err.Source)
        Resume Next
    End Sub
End Class
