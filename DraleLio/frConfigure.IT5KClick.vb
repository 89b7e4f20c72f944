' Handles clicks on the tree view of boards, ports and devices, and supplies the slot and capacity
' rules for boards shown in it. A click first checks and sets a double-click flag and timer. A
' click while the flag is still set is treated as a double click. Otherwise a left click starts a
' move drag of a draggable node, and a right click chooses which shared context menu strip to
' attach to the node, showing or hiding items by node kind, board type, attached devices and
' target version. The other functions read the node text to give a board's display name, its bay
' label, whether it fits a slot, and how many ports or channels it holds.
Option Strict Off
Option Explicit On

Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The node and button arrive from the tree's click event. Node references are kept in the form
    ''' fields m_oNodeJustClicked, m_oDragNode, m_nodForDoubleClick and m_nodContext so that other
    ''' code on the form can read them after this returns.
    ''' </summary>
    Private Sub HandleIT5KClick(ByVal nodClicked As System.Windows.Forms.TreeNode, ByVal btnClicked As System.Windows.Forms.MouseButtons)

        '2/2/09 Added double click functionality for TreeNode items
        If bDoubleClick = True Then
            bDoubleClick = False
            tmrDoubleClick.Enabled = False
            HandleDoubleClick()
        Else

            ' On a first click the flag is armed and the timer started so that a following click
            ' can be seen as a double click. The single-click handling below still runs at once.
            bDoubleClick = True
            tmrDoubleClick.Enabled = True

            If btnClicked = System.Windows.Forms.MouseButtons.Left Then

                m_oNodeJustClicked = nodClicked
                If Not m_oNodeJustClicked Is Nothing Then
                    ' Nodes that may not be dragged end the handling here, before the selection
                    ' changes or a drag begins.
                    If Not CanIT5KNodeBeDragged(m_oNodeJustClicked) Then
                        Return
                    End If

                    ' The selection is updated using the modifier keys held at the moment of the
                    ' click, before the node is recorded as the drag source.
                    AdjustSelection(m_oNodeJustClicked, System.Windows.Forms.Control.ModifierKeys)
                    m_oDragNode = m_oNodeJustClicked
                    m_nodForDoubleClick = m_oNodeJustClicked
                    ' DoDragDrop does not return until the drag ends. The node itself is the
                    ' payload, and only a move effect is offered.
                    tvIT5K.DoDragDrop(m_oNodeJustClicked, System.Windows.Forms.DragDropEffects.Move)
                End If

            ElseIf btnClicked = System.Windows.Forms.MouseButtons.Right Then

                Dim nSlot As Short
                Dim bMenuItems As Boolean

                ' bMenuItems becomes True once any menu item is made visible, and a strip is
                ' attached only in that case. A node with nothing to offer therefore keeps
                ' whatever ContextMenuStrip it already had.
                bMenuItems = False

                m_nodContext = nodClicked

                If m_nodContext IsNot Nothing Then
                    ' Root nodes have no Parent and get no context menu.
                    If m_nodContext.Parent IsNot Nothing Then

                        If IsBoard(m_nodContext.Name) Then
                            ' An empty board slot gets an install menu chosen by its slot number.
                            ' Slots 1-3 and 15 get mnuInstallModule, the DEI bay slots 4-6, 12-14,
                            ' 20-22 and 28-30 get mnuInstallDEIModule, and any other slot gets
                            ' nothing. For example, slot 13 is labelled 'DEI #2 Bay 2' by
                            ' GetSlotTextFromSlot and gets the DEI menu.
                            If IsNone(m_nodContext.Name) Then
                                nSlot = GetSlotFromText(m_nodContext.Text)

                                Select Case nSlot
                                    Case 1,
                                         2,
        3,
        15
                                        m_nodContext.ContextMenuStrip = Me.mnuInstallModule


                                    Case 4, 5, 6, 12, 13, 14, 20, 21, 22, 28, 29, 30
                                        m_nodContext.ContextMenuStrip = Me.mnuInstallDEIModule

                                End Select

                            Else
                                Dim bShowUninstalledMenuItem As Boolean

                                ' mnuModifyModule is shared by every board node, so its optional
                                ' items are reset first. Otherwise they would keep the visibility
                                ' left by the previous right click.
                                bShowUninstalledMenuItem = False
                                mnuUninstalled.Visible = True
                                mnuConvertLS2ToLS4.Visible = False
                                mnuConvertLS4ToLS2.Visible = False


                                mnuConvertT1MToT1M2.Visible = False


                                mnuConvertT1M2ToT1M.Visible = False


                                ' The grouping nodes for IP devices, CPU devices, loop start ports
                                ' and single line ports are never offered uninstall or conversion.
                                If Not m_nodContext.Name = KEY_IP_DEVICES And Not m_nodContext.Name = KEY_CPU_DEVICES And Not m_nodContext.Name = KEY_LOOP_START_PORTS And Not m_nodContext.Name = KEY_SINGLE_LINE_PORTS Then
                                    ' A board can be uninstalled only when AnyDevicesOnNode finds
                                    ' nothing beneath it.
                                    If Not AnyDevicesOnNode(m_nodContext) Then
                                        bShowUninstalledMenuItem = True
                                        bMenuItems = True
                                    End If

                                    ' Conversions depend on the board type number parsed from the
                                    ' node text. GetIT5KBoardNameFromTypeAndSlot names 880 the
                                    ' 2-port loop start module, 885 the 4-port one, 1006
                                    ' 'T1/E1/PRI Module' and 1007 its dual form.
                                    Dim nType As Short = GetBoardTypeFromText(m_nodContext.Text)

                                    Select Case nType

                                        Case 880
                                            mnuConvertLS2ToLS4.Visible = True
                                            bMenuItems = True

                                        Case 885
                                            Dim nd As Object

                                            ' The walk goes from the first child to the third, and
                                            ' then the third and fourth children are tested. A
                                            ' 4-port board may shrink to 2 ports only when both of
                                            ' its upper ports are empty.
                                            nd = m_nodContext.FirstNode
                                            nd = nd.NextNode
                                            nd = nd.NextNode

                                            If IsNone(nd.Name) And IsNone(nd.NextNode.Name) Then

                                                mnuConvertLS4ToLS2.Visible = True
                                                bMenuItems = True

                                            End If

                                        Case 1006
                                            mnuConvertT1MToT1M2.Visible = True
                                            bMenuItems = True

                                        Case 1007
                                            ' A dual module may become single only when its second
                                            ' child, the second port, is empty.
                                            If IsNone(m_nodContext.FirstNode.NextNode.Name) Then
                                                mnuConvertT1M2ToT1M.Visible = True
                                                bMenuItems = True
                                            End If

                                    End Select
                                End If

                                ' mnuUninstalled stays visible only for a board with no devices.
                                ' For example, a type 880 board with devices attached shows the
                                ' menu with only the LS2-to-LS4 conversion.
                                If bMenuItems Then
                                    If Not bShowUninstalledMenuItem Then mnuUninstalled.Visible = False
                                    m_nodContext.ContextMenuStrip = Me.mnuModifyModule
                                End If

                            End If

                        ElseIf IsPort(m_nodContext.Name) Then
                            Dim bShowNoneMenuItem As Boolean

                            bShowNoneMenuItem = False
                            mnuPortNone.Visible = True

                            ' Ports follow the board pattern. Empty ports get mnuInstallPort,
                            ' while occupied ports get mnuModifyPort only when no devices hang
                            ' below them. If devices exist, bMenuItems stays False and no menu is
                            ' attached.
                            If IsNone(m_nodContext.Name) Then

                                m_nodContext.ContextMenuStrip = Me.mnuInstallPort

                            Else

                                If Not AnyDevicesOnNode(m_nodContext) Then
                                    bShowNoneMenuItem = True
                                    bMenuItems = True
                                Else
                                    bShowNoneMenuItem = False
                                End If

                                If bMenuItems Then
                                    If Not bShowNoneMenuItem Then mnuPortNone.Visible = False
                                    m_nodContext.ContextMenuStrip = Me.mnuModifyPort
                                End If
                            End If

                        ElseIf IsDevice(m_nodContext.Name) Then
                            Dim bShowNoneMenuItem As Boolean

                            bShowNoneMenuItem = False

                            ' The shared device menu's items are reset before deciding which of
                            ' them apply to this node.
                            mnuDeviceNone.Visible = True
                            mnuConvertToIPEndpoint.Visible = False
                            mnuConvertToIPSoftphone.Visible = False
                            mnuConvertToElderixIPEndpoint.Visible = False

                            ' Empty device entries and devices directly under the CPU devices
                            ' group get no menu, because bMenuItems stays False for them.
                            If Not (IsNone(m_nodContext.Name)) And Not m_nodContext.Parent.Name = KEY_CPU_DEVICES Then

                                bShowNoneMenuItem = True
                                bMenuItems = True
                                ' The shared None item is relabelled Delete for device nodes.
                                mnuDeviceNone.Text = "Delete"

                                ' m_strTgtVersion is compared as a string, character by character.
                                ' A value of '31' or above uses the newest labels, a value from
                                ' '24' up to below '31' uses the middle set, and anything lower
                                ' falls to the last branch.
                                If m_strTgtVersion >= "31" Then

                                    ' The menu captions are rewritten for this version. In each
                                    ' branch, a device's own kind stays hidden and only the
                                    ' conversions to the other two IP device kinds are shown,
                                    ' matched by a substring of the node text.
                                    mnuConvertToIPSoftphone.Text = "Convert to IP Softphone"
                                    mnuConvertToIPEndpoint.Text = "Convert to 86xx"
                                    mnuConvertToElderixIPEndpoint.Text = "Convert to 52xx/53xx"

                                    If InStr(m_nodContext.Text, "86xx") > 0 Then
                                        'IP Endpoint can only be converted to MIP
                                        'or switched to ITS-IP Softphone
                                        'or switched to 52xx/53xx
                                        mnuConvertToIPSoftphone.Visible = True
                                        mnuConvertToElderixIPEndpoint.Visible = True

                                    ElseIf InStr(m_nodContext.Text, "IP Softphone") > 0 Then
                                        'ITS-IP Softphone can only be converted to ITS-IP Endpoint
                                        'or switched to 52xx/53xx phone
                                        '1/09/07 ITS-IP Softphone can also be converted to MIP
                                        mnuConvertToIPEndpoint.Visible = True
                                        mnuConvertToElderixIPEndpoint.Visible = True

                                    ElseIf InStr(m_nodContext.Text, "52xx/53xx") > 0 Then
                                        'MIP can only be converted to ITS-IP Endpoint
                                        'or switched to ITS-IP Softphone
                                        mnuConvertToIPEndpoint.Visible = True
                                        mnuConvertToIPSoftphone.Visible = True
                                    End If

                                ElseIf m_strTgtVersion >= "24" Then

                                    mnuConvertToIPSoftphone.Text = "Convert to CallaTor IP Softphone"
                                    mnuConvertToIPEndpoint.Text = "Convert to CallaTor IP Endpoint"

                                    If InStr(m_nodContext.Text, "CallaTor IP Endpoint") <> 0 Then
                                        '7-28-09 added 3.0 restrictions that allow conversions
                                        'between ITS-IP Endpoint and ITS-IP Softphone
                                        'ITS-IP Endpoint can only be converted to ITS-IP Softphone
                                        'or switch to MIP
                                        mnuConvertToIPSoftphone.Visible = True
                                        mnuConvertToElderixIPEndpoint.Visible = True
                                    ElseIf InStr(m_nodContext.Text, "CallaTor IP Softphone") > 0 Then
                                        'ITS-IP Softphone can only be converted to ITS-IP Endpoint
                                        'or switch to MIP
                                        mnuConvertToIPEndpoint.Visible = True
                                        mnuConvertToElderixIPEndpoint.Visible = True
                                    ElseIf InStr(m_nodContext.Text, "Elderix IP Endpoint") > 0 Then
                                        'MIP can be changed to ITS-IP Endpoint
                                        'or switched to ITS-IP Softphone
                                        mnuConvertToIPEndpoint.Visible = True
                                        mnuConvertToIPSoftphone.Visible = True
                                    End If

                                Else

                                    ' Older targets can only switch between IP Endpoint and IP
                                    ' Softphone.
                                    If InStr(m_nodContext.Text, "IP Endpoint") > 0 Then
                                        mnuConvertToIPSoftphone.Visible = True
                                    ElseIf InStr(m_nodContext.Text, "IP Softphone") > 0 Then
                                        mnuConvertToIPEndpoint.Visible = True
                                    End If

                                End If

                            End If


                            ' The None/Delete item stays visible only when bShowNoneMenuItem was
                            ' set, that is, for a non-empty device outside the CPU group.
                            If bMenuItems Then
                                If Not bShowNoneMenuItem Then mnuDeviceNone.Visible = False
                                m_nodContext.ContextMenuStrip = Me.mnuDevice

                            End If

                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the bay prefix shown in front of a board name. Plain bays 1-3 give 'Bay n' and slot
    ''' 15 gives 'Bay 4' (15 - 11). Each DEI group subtracts its base so that it shows bays 1-3:
    ''' slots 4-6 minus 3, 12-14 minus 11, 20-22 minus 19 and 28-30 minus 27. Example: slot 21 gives
    ''' 'DEI #3 Bay 2:  '. Slots 10 and 11 get an empty prefix, and any other slot gets '&lt;???&gt;
    ''' '.
    ''' </summary>
    Private Function GetSlotTextFromSlot(ByRef nSlot As Short) As String

        Select Case nSlot
            Case 1, 2, 3
                GetSlotTextFromSlot = "Bay " & CStr(CStr(nSlot)) & ":  "
            Case 4, 5, 6
                GetSlotTextFromSlot = "DEI #1 Bay " & Format(nSlot - 3) & ":  "
            Case 10
                GetSlotTextFromSlot = ""
            Case 11
                GetSlotTextFromSlot = ""
            Case 12, 13, 14

                GetSlotTextFromSlot = "DEI #2 Bay " & Format(nSlot - 11) & ":  "
            Case 15
                GetSlotTextFromSlot = "Bay " & Format(nSlot - 11) & ":  "
            Case 20, 21, 22
                GetSlotTextFromSlot = "DEI #3 Bay " & Format(nSlot - 19) & ":  "
            Case 28, 29, 30
                GetSlotTextFromSlot = "DEI #4 Bay " & Format(nSlot - 27) & ":  "

            Case Else
                GetSlotTextFromSlot = "<???>  "
        End Select

    End Function

    ''' <summary>
    ''' strText is not matched directly; GetBoardTypeFromText turns it into a type number. For some
    ''' board families, nSlot then picks the variant name.
    ''' </summary>
    Private Function GetIT5KBoardNameFromTypeAndSlot(ByRef strText As String, ByRef nSlot As Short) As String

        Dim nType As Short = GetBoardTypeFromText(strText)

        Select Case nType
            Case 491
                GetIT5KBoardNameFromTypeAndSlot = "E1 Module"
            Case 483
                GetIT5KBoardNameFromTypeAndSlot = "E1/PRI Module"
            Case 253
                GetIT5KBoardNameFromTypeAndSlot = "T1 Module"
            Case 261
                GetIT5KBoardNameFromTypeAndSlot = "T1/PRI Module"
            Case 1006
                GetIT5KBoardNameFromTypeAndSlot = "T1/E1/PRI Module"
            Case 1007
                GetIT5KBoardNameFromTypeAndSlot = "Dual T1/E1/PRI Module"
            ' Digital types are named the Desktop module in plain bays 1-3 and 15, and the
            ' Endpoint module in every other slot.
            Case 260, 257, 247, 255
                Select Case True
                    Case nSlot >= 1 And nSlot <= 3, nSlot = 15
                        GetIT5KBoardNameFromTypeAndSlot = "Digital Desktop Module - 16"
                    Case Else
                        GetIT5KBoardNameFromTypeAndSlot = "Digital Endpoint Module - 16"
                End Select

            ' For single line types, slot 11 means the built-in ports, slots up to 3 and slot 15
            ' give the 4-port module, and any other slot gives the 8-port module.
            Case 254, 263, 881, 998, 999
                Select Case True
                    Case nSlot = 11
                        GetIT5KBoardNameFromTypeAndSlot = "Single Line Ports"
                    Case nSlot <= 3, nSlot = 15
                        GetIT5KBoardNameFromTypeAndSlot = "Single Line Module - 4"
                    Case Else
                        GetIT5KBoardNameFromTypeAndSlot = "Single Line Module - 8"
                End Select

            ' Slot 10 is checked before the type, so type 880 in slot 10 is still named 'Loop
            ' Start Ports'. Outside slot 10, 880 is the 2-port module and the other listed types
            ' are the 4-port module.
            Case 251, 252, 258, 259, 326, 327, 880, 885
                Select Case True
                    Case nSlot = 10
                        GetIT5KBoardNameFromTypeAndSlot = "Loop Start Ports"

                    Case nType = 880
                        GetIT5KBoardNameFromTypeAndSlot = "Loop Start Module - 2"

                    Case Else
                        GetIT5KBoardNameFromTypeAndSlot = "Loop Start Module - 4"
                End Select


            Case 576, 577, 882
                GetIT5KBoardNameFromTypeAndSlot = "Basic Rate Module - 2"

                '10-23-06 IP Devices
            Case 845, 693
                GetIT5KBoardNameFromTypeAndSlot = STR_IP_DEVICES


            Case 262
                GetIT5KBoardNameFromTypeAndSlot = "Uninstalled"

            Case Else
                GetIT5KBoardNameFromTypeAndSlot = "<???>"

        End Select

    End Function

    ''' <summary>
    ''' Decides from substrings of the board text which slot numbers accept the board. When
    ''' strTextSlotParent contains STR_T1, BRS, loop start and single line boards are refused. The
    ''' branches are tested in order: uninstalled or None, digital or keyset, BRS, T1/E1/PRI, loop
    ''' start, then single line. A text that could match several branches is handled by the first
    ''' one only. Slot 15 is opened to plain-bay boards only when IsHX() is True.
    ''' </summary>
    Private Function IsBoardAllowedInSlot(ByRef strText As String, ByRef nSlot As Short, ByRef strTextSlotParent As String) As Boolean

        Dim bResult As Boolean = False

        ' Empty or uninstalled entries fit in any slot.
        If InStr(strText, STR_UNINSTALLED) > 0 Or InStr(strText, "None") > 0 Then
            bResult = True
        ElseIf InStr(strText, STR_DIGITAL) > 0 Or InStr(strText, STR_KEYSET) Then

            ' On HX, the plain bays 1-3 and 15 also take digital modules; otherwise only the DEI
            ' bays do. For example, slot 2 returns True on HX and False otherwise.
            If IsHX() Then
                bResult = (nSlot >= 1 And nSlot <= 6) Or (nSlot >= 12 And nSlot <= 15) Or (nSlot >= 20 And nSlot <= 22) Or (nSlot >= 28 And nSlot <= 30)

            Else

                '8/16/2007 - SR20070710 - allow Bay 1-3 if HX system
                bResult = (nSlot >= 4 And nSlot <= 6) Or (nSlot >= 12 And nSlot <= 14) Or (nSlot >= 20 And nSlot <= 22) Or (nSlot >= 28 And nSlot <= 30)

            End If

        ElseIf InStr(strText, STR_BRS) > 0 Then
            If InStr(strTextSlotParent, STR_T1) = 0 Then

                If IsHX() Then
                    bResult = (nSlot <= 3) Or (nSlot = 15)
                Else
                    bResult = (nSlot <= 3)
                End If

            End If
        ElseIf InStr(strText, STR_T1) > 0 Or InStr(strText, STR_E1) > 0 Or InStr(strText, STR_PRI) > 0 Or InStr(strText, STR_PRIMARY) > 0 Then
            ' 1/2 T1/E1 Board
            If IsHX() Then
                bResult = (nSlot <= 3 Or nSlot = 15)
            Else
                bResult = (nSlot <= 3)
            End If

        ElseIf InStr(strText, STR_LOOP) > 0 Then

            '6/17/2008 - If T1 then there are no loop start ports
            If InStr(strTextSlotParent, STR_T1) = 0 Then
                ' ' - 4' is tested before STR_PORTS. A loop start text matching neither is taken
                ' as the 2-port module, which may go in the plain bays or in slot 10.
                If InStr(strText, " - 4") <> 0 Then
                    'Loop Start Module 4 ports
                    If IsHX() Then
                        bResult = (nSlot <= 3) Or (nSlot = 15)
                    Else
                        bResult = (nSlot <= 3)
                    End If
                ElseIf InStr(strText, STR_PORTS) > 0 Then
                    'Loop Start Ports
                    bResult = (nSlot = 10)
                Else
                    'Loop Start Module 2 ports
                    If IsHX() Then
                        bResult = (nSlot <= 3) Or (nSlot = 10) Or (nSlot = 15)
                    Else
                        bResult = (nSlot <= 3) Or (nSlot = 10)
                    End If
                End If
            End If
        ElseIf InStr(strText, STR_SL) > 0 Then
            If InStr(strTextSlotParent, STR_T1) = 0 Then
                ' For single line boards, the port count suffix in the text picks the allowed
                ' slots. Four ports fit the plain bays, eight ports fit the DEI bays, and the
                ' ports entry fits only slot 11.
                If InStr(strText, " - 4") <> 0 Then

                    '4 port SL module

                    If IsHX() Then
                        bResult = (nSlot <= 3) Or (nSlot = 15)
                    Else
                        bResult = (nSlot <= 3)
                    End If
                ElseIf InStr(strText, " - 8") <> 0 Then

                    '8 port SL module

                    bResult = (nSlot >= 4 And nSlot <= 6) Or (nSlot >= 12 And nSlot <= 14) Or (nSlot >= 20 And nSlot <= 22) Or (nSlot >= 28 And nSlot <= 30)
                ElseIf InStr(strText, STR_PORTS) > 0 Then

                    'Single Line Ports
                    bResult = (nSlot = 11)

                Else
                    '2 port SL module - should only be in bay slots or processor slots
                    If IsHX() Then
                        ' A 2-port single line module on HX may go in the plain bays, the DEI bays
                        ' or slots 11-15.
                        bResult = (nSlot <= 6) Or (nSlot >= 11 And nSlot <= 15) Or (nSlot >= 20 And nSlot <= 22) Or (nSlot >= 28 And nSlot <= 30)
                    ElseIf (nSlot > 3) Or (m_nSLM4Modules < MetaDatabase.GetSLM4Boards()) Then
                        bResult = (nSlot <= 6) Or (nSlot >= 11 And nSlot <= 14) Or (nSlot >= 20 And nSlot <= 22) Or (nSlot >= 28 And nSlot <= 30)
                    End If


                End If
            End If
        End If

        IsBoardAllowedInSlot = bResult

    End Function

    ''' <summary>
    ''' T1 and E1 boards report their per-port channel count from GetMaxChildrenPerPort. Every other
    ''' board reports its port count from GetMaxPortsPerBoard, whose Object result is converted to
    ''' Integer under Option Strict Off.
    ''' </summary>
    Private Function GetMaxChildrenPerBoard(ByRef strText As String, ByRef nSlot As Short) As Integer

        If InStr(strText, STR_T1) > 0 Or InStr(strText, STR_E1) > 0 Then
            GetMaxChildrenPerBoard = GetMaxChildrenPerPort(strText)
        Else
            GetMaxChildrenPerBoard = GetMaxPortsPerBoard(strText, nSlot)
        End If

    End Function

    ''' <summary>
    ''' Returns a port count derived from the board text and slot. A text matching no branch returns
    ''' 0.
    ''' </summary>
    Private Function GetMaxPortsPerBoard(ByRef strText As String, ByRef nSlot As Short) As Object

        Dim numPorts As Object

        numPorts = 0

        If InStr(strText, STR_BRS) > 0 Then
            ' 2 BRS m
            numPorts = 2
        ElseIf InStr(strText, STR_E1) > 0 Or InStr(strText, STR_T1) > 0 Or InStr(strText, STR_PRI) > 0 Or InStr(strText, STR_PRIMARY) > 0 Then
            ' 1/2 T1/E1 Board
            If InStr(strText, "Dual") <> 0 Then
                numPorts = 2
            Else
                numPorts = 1
            End If

        ElseIf InStr(strText, STR_DIGITAL) > 0 Then
            ' 16 Digital

            '7/7/2008 - Digital Modules now have 16 ports

            numPorts = 16
        ElseIf InStr(strText, STR_LOOP) > 0 Then
            ' 2 or 4 Loop Start

            If nSlot <= 3 Or nSlot = 15 And IsHX() Then

                If InStr(strText, "- 2") > 0 Then
                    numPorts = 2
                Else
                    numPorts = 4
                End If
            Else
                If IsHX() Then
                    numPorts = 4
                Else
                    numPorts = 2
                End If
            End If

        ElseIf InStr(strText, STR_SL) > 0 Then
            ' 2, 4 or 8 SL

            If nSlot <= 3 Or nSlot = 15 And IsHX() Then
                numPorts = 4
            ElseIf nSlot = 11 Then
                If IsHX() Then
                    numPorts = 4
                Else
                    numPorts = 2
                End If

            Else
                numPorts = 8
            End If
        ElseIf InStr(strText, STR_IP_DEVICES) > 0 Then

            '10/30/06 IP Station Set Modules
            numPorts = MetaDatabase.GetMaxIPVoiceChannels()
        End If

        GetMaxPortsPerBoard = numPorts

    End Function

    ''' <summary>
    ''' Gives the channel count per port. A T1 text containing PRI or primary gives 23, a plain T1
    ''' gives 24 and an E1 gives 30. Digital, loop, single line, BRS and IP boards give 1, and any
    ''' other text gives 0. STR_T1 is tested before STR_E1, so a text matching both counts as T1.
    ''' </summary>
    Private Function GetMaxChildrenPerPort(ByRef strText As String) As Integer

        Dim numPorts As Integer

        numPorts = 0

        If InStr(strText, STR_T1) > 0 Then
            '7-30-09 Used to be 25, but now with Primary/Secondary, it's 23 for PRIs
            If InStr(strText, STR_PRI) > 0 Or InStr(strText, STR_PRIMARY) > 0 Then
                numPorts = 23
            Else
                numPorts = 24
            End If
        ElseIf InStr(strText, STR_E1) > 0 Then
            numPorts = 30
        ElseIf InStr(strText, STR_DIGITAL) > 0 _
          Or InStr(strText, STR_LOOP) > 0 _
          Or InStr(strText, STR_SL) > 0 _
          Or InStr(strText, STR_BRS) > 0 _
          Or InStr(strText, STR_IP_DEVICES) > 0 Then
            numPorts = 1
        End If

        GetMaxChildrenPerPort = numPorts

    End Function

    ''' <summary>
    ''' strElderixText does not affect the result. For a board whose text contains 'T1/E1/PRI', the
    ''' children are walked via FirstNode and NextNode, and the function returns True at the first
    ''' empty one. With no children, or with every child occupied, it returns False. Any other
    ''' board, and any node that is not a board, is allowed only when AnyDevicesOnNode finds no
    ''' devices beneath it.
    ''' </summary>
    Private Function ElderixBoardAllowedOnNode(ByRef nodNode As Object, ByRef strElderixText As String) As Boolean

        Dim nd As Object

        ElderixBoardAllowedOnNode = False
        '1/8/2007 - a T1/E1/PRI module only accepts a board while one of its ports is empty
        If IsBoard(nodNode.Name) Then

            If InStr(nodNode.Text, "T1/E1/PRI") Then
                If nodNode.Nodes.Count > 0 Then
                    nd = nodNode.FirstNode
                    Do
                        If IsNone(nd.Name) Then
                            ElderixBoardAllowedOnNode = True
                            Exit Function
                        End If
                        nd = nd.NextNode

                    Loop Until nd Is Nothing

                End If
            Else
                ElderixBoardAllowedOnNode = Not AnyDevicesOnNode(nodNode)
            End If
        Else
            ElderixBoardAllowedOnNode = Not AnyDevicesOnNode(nodNode)
        End If

    End Function

End Class
