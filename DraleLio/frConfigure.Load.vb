Option Strict Off
Option Explicit On
Partial Friend Class frConfigure
    Inherits System.Windows.Forms.Form

#Region "Window Controls"

    Private Sub frConfigure_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        ' A click is treated as a double click only within the system's double-click time.
        tmrDoubleClick.Interval = SystemInformation.DoubleClickTime

        'temporarily treat the 16 port DT module as the 8 port 
        'until the memory limitation can be solved.
        If m_strTgtVersion >= "23" Then
            m_bDualT1 = True
            mnuT1Module.Visible = False
            mnuT1PRIModule.Visible = False
            mnuE1PRIModule.Visible = False
            mnuDualT1E1PRIModule.Visible = True
            mnuT1E1PRIModule.Visible = True
            mnuDigitalDesktopModule16.Visible = False
        End If
        ' This runs after the version check and always overrides the 16-port module visibility set
        ' there.
        If IsHX() Then
            mnuDigitalDesktopModule16.Visible = True
        Else
            mnuDigitalDesktopModule16.Visible = False
        End If

        'Calculate the tree's offsets for resizing
        m_nTreeOffsetBetween = tvIT5K.Left - tvElderix.Width
        m_nTreeOffsetWidth = Me.Width - tvElderix.Width - tvIT5K.Width - m_nTreeOffsetBetween
        m_nTreeOffsetHeight = Me.Height - tvElderix.Height

        'Calculate the buttons' offsets for resizing
        m_nButtonOffsetFromBottom = Me.Height - btnHelp.Top

        m_nButtonClearOffsetFromRight = Me.Width - btnClear.Left

        m_nButtonFinishOffsetFromRight = Me.Width - btnFinish.Left

        m_nButtonCancelOffsetFromRight = Me.Width - btnCancel.Left
        m_nLabelOffsetWidth = Me.Width - lblStatus.Width
        m_nLabelStatusOffsetFromBottom = Me.Height - lblStatus.Top

        tvElderix.AllowDrop = True
        tvIT5K.AllowDrop = True
        m_bInDrag = False
        m_oDragNode = Nothing
        '---------------------------------------
        'Populate the Elderix system devices tree
        '---------------------------------------
        Dim bIPLimitExceeded As Boolean = False
        ' Format "00" pads the node number, so node 3 becomes "03:". Every location text starts
        ' with this 3-character prefix.
        m_strLocalNodeNumber = Format(m_nLocalNodeNumber, "00") & ":"
        Dim objBoardNode As TreeNode 'UPGRADE_WARNING: TreeNode has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
        Dim objDeviceNode As TreeNode 'UPGRADE_WARNING: TreeNode has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
        Dim objExcludedBoardNode As TreeNode 'UPGRADE_WARNING: TreeNode has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
        Dim objNode As TreeNode 'UPGRADE_WARNING: TreeNode has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
        Dim nSlot As Short
        Dim rsBoards As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsDevices As Microsoft.Office.Interop.Access.Dao.Recordset = Nothing
        Dim strBoardKey As String
        Dim strTableKey As String
        Dim strText As String
        Dim strSlotText As String
        Dim strPortText As String
        Dim strBoardName As String
        Dim strDeviceName As String
        Dim nDeviceType As Short
        Dim nExtValue As Short
        Dim strExtension As String
        Dim strExtension2 As String
        Dim strCircuit As String
        Dim nDeviceImage As Short
        Dim strKey As String
        Dim nNumberOfPorts As Short
        Dim nMultiDevPorts As Short
        'Create the root node for the IT5K boards
        m_nodIT5K = tvIT5K.Nodes.Add(KEY_IT5K, GetBoardName(m_nTargetCPUType) & " Modules/Devices", 17, 17)

        ' Bay keys do not run in sequence. Bay 4 exists only on HX, under key NB15, and DEI #3 and
        ' #4 are added only when the target version is at least "30".
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB01", "Bay 1:  Uninstalled", 0, 0)
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB02", "Bay 2:  Uninstalled", 0, 0)
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB03", "Bay 3:  Uninstalled", 0, 0)
        If IsHX() Then  '6.5
            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB15", "Bay 4:  Uninstalled", 0, 0)
        Else
            ' No 4th bay for 5000 CP
        End If
        '-----------------------------------------
        'Add folder for IP devices on the IT5K
        '-----------------------------------------
        m_nodIPDevices = m_nodIT5K.Nodes.Add(KEY_IP_DEVICES, STR_IP_DEVICES, 2, 2)

        '-----------------------------------------
        'Add folder for CPU loop start devices
        '-----------------------------------------
        objExcludedBoardNode = m_nodIT5K.Nodes.Add(KEY_LOOP_START_PORTS, "Loop Start Ports", 3, 3)
        ' The board number passed here matches the folder key, so 10 goes with CB10 and 11 goes
        ' with CB11.
        PopulateBoard(objExcludedBoardNode, 10)
        '-----------------------------------------
        'Add folder for CPU single line devices
        '-----------------------------------------
        objExcludedBoardNode = m_nodIT5K.Nodes.Add(KEY_SINGLE_LINE_PORTS, "Single Line Ports", 3, 3)
        PopulateBoard(objExcludedBoardNode, 11)

        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB04", "DEI #1 Bay 1:  Uninstalled", 0, 0)
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB05", "DEI #1 Bay 2:  Uninstalled", 0, 0)
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB06", "DEI #1 Bay 3:  Uninstalled", 0, 0)

        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB12", "DEI #2 Bay 1:  Uninstalled", 0, 0)
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB13", "DEI #2 Bay 2:  Uninstalled", 0, 0)
        objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB14", "DEI #2 Bay 3:  Uninstalled", 0, 0)
        If m_strTgtVersion >= "30" Then
            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB20", "DEI #3 Bay 1:  Uninstalled", 0, 0)
            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB21", "DEI #3 Bay 2:  Uninstalled", 0, 0)
            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB22", "DEI #3 Bay 3:  Uninstalled", 0, 0)

            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB28", "DEI #4 Bay 1:  Uninstalled", 0, 0)
            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB29", "DEI #4 Bay 2:  Uninstalled", 0, 0)
            objExcludedBoardNode = m_nodIT5K.Nodes.Add("NB30", "DEI #4 Bay 3:  Uninstalled", 0, 0)
        End If

        '' Add new devices not on boards.
        objExcludedBoardNode = m_nodIT5K.Nodes.Add(KEY_CPU_DEVICES, "Miscellaneous Devices", 3, 3)

        '-----------------------------------------
        'Initialize the CPU device images
        '-----------------------------------------
        m_nSLM4Modules = 0
        ' The array must already have indexes 1 to 30 before this runs. Each entry is an image
        ' index in the tree's image list.
        m_arrnImages(1) = 1
        m_arrnImages(2) = 1
        m_arrnImages(3) = 1
        m_arrnImages(4) = 1
        m_arrnImages(5) = 1
        m_arrnImages(6) = 1
        m_arrnImages(7) = 3
        m_arrnImages(8) = 3
        m_arrnImages(9) = 3
        m_arrnImages(10) = 3
        m_arrnImages(11) = 3
        m_arrnImages(12) = 1
        m_arrnImages(13) = 1
        m_arrnImages(14) = 1
        m_arrnImages(15) = 1
        m_arrnImages(16) = 3
        m_arrnImages(17) = 3
        m_arrnImages(18) = 3
        m_arrnImages(19) = 3
        m_arrnImages(20) = 1
        m_arrnImages(21) = 1
        m_arrnImages(22) = 1
        m_arrnImages(23) = 3
        m_arrnImages(24) = 3
        m_arrnImages(25) = 3
        m_arrnImages(26) = 3
        m_arrnImages(27) = 3
        m_arrnImages(28) = 1
        m_arrnImages(29) = 1
        m_arrnImages(30) = 1

        '-------------------------------------------------
        'Add root nodes on Elderix tree and excluded tree
        '-------------------------------------------------
        m_nodElderix = tvElderix.Nodes.Add("AAElderix", "Elderix Cards/Devices", 17, 17)
        ' This has the same key as the Elderix root, but it is in a different TreeView, and Find
        ' searches only one tree.
        objNode = tvExcluded.Nodes.Add("AAElderix", GetBoardName(m_nSourceCPUType) & " - " & m_strSourceVersion, 17, 17)
        m_nodExcluded = objNode.Nodes.Add(KEY_EXCLUDED, STR_EXCLUDED, 7, 7)
        m_nodUnsupported = m_nodElderix.Nodes.Add(KEY_UNSUPPORTED, STR_UNSUPPORTED, 6, 6)

        m_strNextMultiDevicePortKey = CStr(1)
        ' Boards are read in slot order, so board folders appear by slot.
        rsBoards = m_dbSource.OpenRecordset("SELECT * FROM [Boards] ORDER BY [slot_number] ASC")
        Do While rsBoards.EOF = False
            ' UPGRADE_WARNING: Couldn't resolve default property of object rsBoards.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            nSlot = rsBoards.Fields("slot_number").Value
            strSlotText = m_strLocalNodeNumber & Format(nSlot, "00")
            ' UPGRADE_WARNING: Couldn't resolve default property of object rsBoards.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            strBoardName = GetBoardName(CShort(rsBoards.Fields("type_id").Value))
            ' UPGRADE_WARNING: Couldn't resolve default property of object rsBoards.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            strBoardKey = "AB" & rsBoards.Fields("board_id").Value
            ' For the first list of types, no board folder is created. The board types in the next
            ' two lists get folders under Unsupported or Excluded instead of under the Elderix
            ' root.
            Select Case rsBoards.Fields("type_id").Value
                Case 262, 323, 570, 713, 250, 256, 714, 685, 715, 508, 670
                Case 248, 620
                    objBoardNode = m_nodUnsupported.Nodes.Add(strBoardKey, strSlotText & "  " & strBoardName, 5, 5)
                Case 845, 693
                    objBoardNode = m_nodExcluded.Nodes.Add(strBoardKey, strSlotText & "  " & strBoardName, 5, 5)
                Case Else
                    objBoardNode = m_nodElderix.Nodes.Add(strBoardKey, strSlotText & "  " & strBoardName, 5, 5)
                    ' Only board folders under the Elderix root keep their text in Tag.
                    objBoardNode.Tag = objBoardNode.Text
            End Select

            ' The lookahead for multi-device ports below depends on this ordering: all circuits of
            ' one port come next to each other, and circuit 1 starts a new port.
            rsDevices = m_dbSource.OpenRecordset("SELECT * FROM [QueryDevices] WHERE [board_id] = " & CLng(rsBoards.Fields("board_id").Value) & " ORDER BY [port],[circuit] ASC")
            Do While rsDevices.EOF = False
                ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                strTableKey = "AD" & rsDevices.Fields("device_id").Value
                ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                strPortText = strSlotText & "." & Format(rsDevices.Fields("Port").Value, "00")
                ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                nDeviceType = rsDevices.Fields("folder_type").Value
                strDeviceName = GetDeviceName(nDeviceType, "A", strBoardName)
                ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                strExtension = "x" & rsDevices.Fields("extension").Value
                ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Not rsDevices.Fields("UserName").Value = "" Then
                    ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    strExtension = strExtension & "/" & rsDevices.Fields("UserName").Value
                End If
                ' The layout is the location, the device name and the extension/user, separated by
                ' two spaces, for example "01:05.03  Keyset  x100/Name".
                strText = strPortText & "  " & strDeviceName & "  " & strExtension
                nDeviceImage = GetDeviceImage(strDeviceName)

                strKey = ""
                'Check whether the board is supported or excluded
                ' UPGRADE_WARNING: Couldn't resolve default property of object rsBoards.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Select Case rsBoards.Fields("type_id").Value
                    ' On these board types, device type 695 goes to the excluded list, and other
                    ' devices go to the IP folder until it holds the maximum number of IP voice
                    ' channels.
                    Case 845, 693  '2.8 keyset in 4-slot SLM-6 to allow device transfer
                        If nDeviceType = DEVICE_TYPE_IP_CONNECTION Then
                            strKey = KEY_EXCLUDED
                        ElseIf MetaDatabase.GetMaxIPVoiceChannels() = m_nodIPDevices.Nodes.Count Then
                            strKey = KEY_UNUSED_IP_DEVICES
                            ' The warning is shown once, at Cleanup, after all the nodes exist,
                            ' not for each device.
                            bIPLimitExceeded = True
                            ' Adding the Unused IP folder a second time would fail because the key
                            ' already exists, so that error is ignored. The normal handler comes
                            ' back on right after.
                            On Error Resume Next
                            'Just incase it has already been created, resume after any error
                            m_nodUnusedIP = m_nodElderix.Nodes.Add(KEY_UNUSED_IP_DEVICES, STR_UNUSED_IP_DEVICES, 3, 3)
                            On Error GoTo ErrorHandler
                            ' This removes the "NN:SS.PP  " prefix, which is 10 characters. For
                            ' example, "01:05.03  Keyset  x100" becomes "Keyset  x100". It assumes
                            ' the node, slot and port each format to two digits.
                            strText = Strings.Right(strText, Len(strText) - 10)
                        Else
                            strKey = KEY_IP_DEVICES
                            strText = GetIPTextFromDeviceText(strDeviceName) & "  " & strExtension
                        End If
                    Case 570, 713, 250, 256, 714, 685, 715, 508, 670
                        Select Case nDeviceType
                            Case 722
                                strKey = KEY_EXCLUDED
                            Case Else
                                strKey = KEY_UNSUPPORTED
                        End Select
                        'We need to convert the location of from the 6 slot rack to the 2 and 3 slot shelfs of
                        'the 5000 so they show up on the top of the tree not in slot 6. If it's their and they
                        'are not converted you'll get a key column error.
                        If nSlot = 8 Then
                            Select Case nDeviceType
                                Case 138
                                    strKey = KEY_CPU_DEVICES
                                    strText = m_strLocalNodeNumber & "08.01.01" & "  " & strDeviceName & "  " & strExtension
                                Case 721
                                    strKey = KEY_CPU_DEVICES
                                    strText = m_strLocalNodeNumber & "08.02.01" & "  " & strDeviceName & "  " & strExtension
                            End Select
                        End If
                    ' Multi-device ports read up to three records (circuits) and turn them into
                    ' one "AM" node. The record after the last circuit that was used must be left
                    ' for the MoveNext at the bottom of the loop.
                    Case 576, 577, 247, 255, 260, 257
                        nMultiDevPorts = nDeviceType
                        ' Set the multi-device port type of the first device name
                        m_arrMultiDevicePorts(CInt(m_strNextMultiDevicePortKey), 0) = rsDevices.Fields("device_id").Value
                        strText = strPortText & "  " & strDeviceName & "  " & strExtension
                        ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                        rsDevices.MoveNext()
                        ' At EOF, MoveLast goes back onto the last record, so the loop's MoveNext
                        ' reaches EOF again and the loop ends.
                        If rsDevices.EOF Then
                            nNumberOfPorts = 1
                            ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                            rsDevices.MoveLast()
                        ElseIf rsDevices.Fields("Circuit").Value = 1 Then
                            nNumberOfPorts = 1
                            ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                            rsDevices.MovePrevious()
                        Else
                            ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            nExtValue = CShort(rsDevices.Fields("folder_type").Value)
                            ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            strExtension2 = "x" & rsDevices.Fields("extension").Value
                            ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If rsDevices.Fields("UserName").Value <> "" Then
                                ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                strExtension2 = strExtension2 & "/" & rsDevices.Fields("UserName").Value
                            End If
                            ' Set the multi-device port type of the second device name
                            m_arrMultiDevicePorts(CInt(m_strNextMultiDevicePortKey), 1) = rsDevices.Fields("device_id").Value
                            strText = strPortText & "  " & GetMultiDevicePortName(nMultiDevPorts, nExtValue, strBoardName) & "  " & strExtension & "  " & strExtension2
                            ' When the second circuit is folder type 136, KeepKeysetWithSerialPort
                            ' decides whether to keep the keyset and split the serial port off, or
                            ' to mark the whole port as unsupported.
                            If nExtValue = 136 Then
                                If KeepKeysetWithSerialPort(strText) Then
                                    ' The split-off serial port is listed under its own "AD"
                                    ' device id, with ".02" added to the port text, for example
                                    ' "01:05.03.02  System Serial Port  x200".
                                    m_nodUnsupported.Nodes.Add("AD" & rsDevices.Fields("device_id").Value, strPortText & ".02  System Serial Port  " & strExtension2, 3, 3)
                                    nNumberOfPorts = 1
                                    'This port is no longer needed as it will not be transfered.
                                    m_arrMultiDevicePorts(CInt(m_strNextMultiDevicePortKey), 1) = 0
                                    strText = strPortText & "  " & strDeviceName & "  " & strExtension
                                Else
                                    nNumberOfPorts = 2
                                    strKey = KEY_UNSUPPORTED
                                End If
                            Else
                                ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                                rsDevices.MoveNext()
                                If rsDevices.EOF Then
                                    nNumberOfPorts = 2
                                    ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                                    rsDevices.MoveLast()
                                ElseIf rsDevices.Fields("Circuit").Value = 1 Then
                                    nNumberOfPorts = 2
                                    ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                                    rsDevices.MovePrevious()
                                Else
                                    ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    strCircuit = "x" & rsDevices.Fields("extension").Value
                                    ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    If rsDevices.Fields("UserName").Value <> "" Then
                                        ' UPGRADE_WARNING: Couldn't resolve default property of object rsDevices.Fields. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                        strCircuit = strCircuit & "/" & rsDevices.Fields("UserName").Value
                                    End If
                                    ' Set the multi-device port type of the third device name
                                    m_arrMultiDevicePorts(CInt(m_strNextMultiDevicePortKey), 2) = rsDevices.Fields("device_id").Value
                                    'If we have a 4+1 with a keyset on the main line and a inward only on the Inward port
                                    'then the things will go badly for us. The 5000CP when it receives a large call will
                                    'want to dial out on a non-existant inward serial port.
                                    strText = strPortText & "  Keyset/MDPM/System Serial  " & strExtension & "  " & strExtension2 & "  " & strCircuit
                                    If KeepKeysetWithSerialPort(strText) Then
                                        ' This is the same split as for the second circuit, but
                                        ' for the third circuit, which gets ".03" added.
                                        m_nodUnsupported.Nodes.Add("AD" & rsDevices.Fields("device_id").Value, strPortText & ".03  System Serial Port  " & strCircuit, 3, 3)
                                        nNumberOfPorts = 2
                                        'This port is no longer needed as it will not be transfered.
                                        m_arrMultiDevicePorts(CInt(m_strNextMultiDevicePortKey), 2) = 0
                                        strText = strPortText & "  Keyset/MDPM  " & strExtension & "  " & strExtension2
                                    Else
                                        nNumberOfPorts = 3
                                        strKey = KEY_UNSUPPORTED
                                    End If
                                End If
                            End If
                        End If

                        ' The counter is a number kept as text. Keys go "AM1", "AM2", and so on,
                        ' and it starts again at 1 on every load.
                        strTableKey = "AM" & m_strNextMultiDevicePortKey
                        m_strNextMultiDevicePortKey = CStr(CDbl(m_strNextMultiDevicePortKey) + 1)
                        nDeviceImage = 3
                        ' strKey is still empty only if no serial-port rule set it to unsupported.
                        ' The port type itself then decides which folder the port goes in.
                        If strKey = "" Then
                            If IsDeviceSupported(nMultiDevPorts) Then
                                strKey = strBoardKey
                            Else
                                strKey = KEY_UNSUPPORTED
                            End If
                        End If

                    ' For these board types the circuit number is added to the location, for
                    ' example "01:05.03.02".
                    Case 253, 261, 491, 483
                        strText = strPortText & "." & Format(rsDevices.Fields("Circuit").Value, "00") & "  " & strDeviceName & "  " & strExtension
                        If IsDeviceSupported(nDeviceType) Then
                            strKey = strBoardKey
                        Else
                            strKey = KEY_UNSUPPORTED
                        End If
                    Case Else
                        If IsDeviceSupported(nDeviceType) Then
                            strKey = strBoardKey
                        Else
                            strKey = KEY_UNSUPPORTED
                        End If
                End Select

                ' Folder keys that start with "C" (CB07, CB08, CB10, CB11) live in the 5000 CP
                ' tree, and the device's table key gets its first letter changed to "I" there, so
                ' "AD123" becomes "ID123" and "AM5" becomes "IM5".
                If Strings.Left(strKey, 1) = "C" Then
                    strTableKey = "I" & Strings.Right(strTableKey, Len(strTableKey) - 1)
                    ' Find returns an empty array if no node has strKey, so the (0) index then
                    ' raises an error, which goes to ErrorHandler.
                    objDeviceNode = tvIT5K.Nodes.Find(strKey, True)(0).Nodes.Add(strTableKey, strText, nDeviceImage, nDeviceImage)
                ElseIf strKey = KEY_EXCLUDED Then
                    objDeviceNode = tvExcluded.Nodes.Find(strKey, True)(0).Nodes.Add(strTableKey, strText, nDeviceImage, nDeviceImage)
                Else
                    objDeviceNode = tvElderix.Nodes.Find(strKey, True)(0).Nodes.Add(strTableKey, strText, nDeviceImage, nDeviceImage)
                End If
                ' Tag holds the text shown when the node was created.
                objDeviceNode.Tag = strText
                ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
                rsDevices.MoveNext()
            Loop
            rsDevices.Close()
            ' UPGRADE_WARNING: Change of value may affect the state of loops or parameters used after control was returned to the caller. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            rsBoards.MoveNext()
        Loop
' Cleanup is reached both when the load ends normally and through Resume Cleanup after an error,
' so the IP warning and tree expansion still happen after a partial load.
Cleanup:
        '==========================================================
        '  Need to set a flag to stop because the message box was
        '  blocking the subsequent screen updates.
        '  Screen updates stopped at the message box and only updated
        '  after selecting the message box button.
        '==========================================================
        If bIPLimitExceeded Then
            MsgBox("The number of IP devices in the Elderix database exceeds the number allowed for the selected 5000 CP System Type. The IP devices that could not be transferred are listed in the Elderix view under 'Unused IP Devices.' Items can be deleted from the 5000 CP 'IP Devices' folder and then transferred from 'Unused IP Devices' as desired.", MsgBoxStyle.Exclamation, "Exceeded 5000 CP IP Device Limit")
        End If

        CleanupAfterDragDrop()

        ' Errors are ignored from here on, so closing a recordset that was never opened does not
        ' go back to the handler. For example, rsDevices is still Nothing when there are no
        ' boards.
        On Error Resume Next
        rsBoards.Close()
        'UPGRADE_WARNING: Couldn't resolve default property of object rsDevices. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        rsDevices.Close()
        'Expand the Elderix tree
        m_nodElderix.Expand()
        'Expand the IT5K tree
        m_nodIT5K.Expand()
        ' Exit Sub keeps the normal path from falling through into ErrorHandler.
        Exit Sub

ErrorHandler:
        Dim sproc As String = "Form_Load"
        ' If HandleException returns True, the statement that failed is tried again. Otherwise the
        ' load stops and goes to Cleanup.
        If HandleException(sproc) Then Resume
        Resume Cleanup
    End Sub

    Private Sub frConfigure_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' The prompt appears only before configuration is done, and only when the user or the
        ' owning form closes this form. Other close reasons close it without asking.
        If (Not m_bConfigurationDone) Then
            If UnloadMode = System.Windows.Forms.CloseReason.UserClosing Or UnloadMode = System.Windows.Forms.CloseReason.FormOwnerClosing Then
                If MsgBox("Are you sure that you want to cancel the conversion?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Cancel 5000 CP Database Conversion") = MsgBoxResult.Yes Then
                    ' Answering Yes lets the close go ahead and marks the conversion as aborted.
                    ' Answering No cancels the close.
                    m_bAbort = True
                Else
                    Cancel = True
                End If
            End If
        End If

        eventArgs.Cancel = Cancel
    End Sub
#End Region

    'This was originally the on resize code, however, we have break it out
    'into an oversized form and this stuff.
End Class
