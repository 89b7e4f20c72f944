Option Strict Off
Option Explicit On
Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form
	
	' Elderix objects

	' IP objects
	
	' Double click variables
	
	Public Sub TreeView_DragDropIT5K(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvIT5K.DragDrop
        On Error GoTo dderr

        Dim bAnyDevicesTransferred As Boolean
        Dim bDroppingOnExistingModule As Boolean
        Dim bNodeExpanded As Boolean
        Dim i As Short
        Dim y As Short
        Dim z As Short
        Dim B As String
        Dim strDestSlot As String
        Dim drgDropl As String
        Dim dragDropSource As String
        Dim x As String
        Dim p As String
        Dim d As String
        Dim strTag As String

        ' Stopped before the drop rewrites the tree, since the MsgBox calls below pump messages
        ' and timers could tick during them.
        tmrHover.Enabled = False
        m_nodHover = Nothing
        tmrIT5KScroll.Enabled = False

        ' Without a destination nothing is moved, but cleanup still runs.
        If Not m_nodDestinationIT5K Is Nothing Then
            drgDropl = m_oDragNode.Text
            dragDropSource = m_nodDestinationIT5K.Text

            ' A whole card is dragged as one unit. Otherwise the nodes in m_colSelected are moved
            ' one by one.
            If m_bDraggingBoard Then
                ' y is the source slot and z the destination slot. Both must fit in a Short.
                y = CShort(GetSlotFromText(m_oDragNode.Text))
                z = CShort(GetSlotFromText(m_nodDestinationIT5K.Text))
                ' need to ensure numbers are "01" not "1"
                B = Format(y, "00")
                strDestSlot = Format(z, "00")

                If m_bDraggingElderix Then ' drag from Elderix
                    If m_bDroppingOnIPDevices Then
                        ' Handle the case where we are moving from Elderix to IP
                        If m_oDragNode.Nodes.Count > 0 Then
                            ' Convert any children of the board node to IP
                            Dim childNode As System.Windows.Forms.TreeNode
                            Dim nextChildNode As System.Windows.Forms.TreeNode

                            childNode = m_oDragNode.FirstNode
                            ' The walk stops when the IP device list is full. Children left over
                            ' keep the card in the Elderix view.
                            Do While Not childNode Is Nothing And m_nodIPDevices.Nodes.Count < MetaDatabase.GetMaxIPVoiceChannels()
                                ' Taken before converting, so the walk does not depend on where
                                ' the child sits afterwards.
                                nextChildNode = childNode.NextNode
                                ' The flag records devices left behind, not devices moved.
                                If ConvertDeviceToIP(childNode) = eATOIPDialogResults.NO_TRANSFER Then
                                    bAnyDevicesTransferred = True
                                End If
                                childNode = nextChildNode
                            Loop
                        End If

                        If Not AnyDevicesOnNode(m_oDragNode) Then
                            ' Remove the node from Elderix without asking
                            RemoveNodeFromElderix(m_oDragNode, KEY_EXCLUDED)
                        Else
                            ' Show message if some of the devices were not transferred
                            If bAnyDevicesTransferred Then
                                Dim strMessage As String
                                strMessage = drgDropl & vbCrLf & vbCrLf & "One or more of the devices on this card " & "could not be converted to IP, so the card has been retained in " & "the Elderix view. The IP Device limit was reached or a " & "device type could not be converted."

                                MsgBox(strMessage, MsgBoxStyle.Exclamation, "Incomplete Device Transfer")
                            End If

                            ' Expand the source node in case it hasn't been transferred
                            m_oDragNode.Expand()
                        End If
                    Else ' Not dragging and dropping onto IP Devices folder
                        ' Dropping a T1/E1 card or port on an empty board location first installs
                        ' a module there. The text is read again because the install changes it.
                        If IsT1E1ModuleOrPort(drgDropl) And m_bDualT1 And IsNone(m_nodDestinationIT5K.Name) And IsBoard(m_nodDestinationIT5K.Name) Then
                            ' Dropped on an open board location - install a T1/E1/PRI module
                            InstallModule("T1/E1/PRI Module", m_nodDestinationIT5K)
                            dragDropSource = m_nodDestinationIT5K.Text
                        End If

                        If IsT1E1ModuleOrPort(dragDropSource) And IsBoard(m_nodDestinationIT5K.Name) And m_bDualT1 Then
                            m_nodDestinationIT5K.Expand()
                            ' Points the drop at the first open port of the module instead of the
                            ' module itself.
                            m_nodDestinationIT5K = GetFirstOpenLocation(m_nodDestinationIT5K)
                            dragDropSource = m_nodDestinationIT5K.Text
                        End If

                        If IsPort(m_nodDestinationIT5K.Name) Then
                            ' dropped on a port
                            If IsNone(m_nodDestinationIT5K.Name) Then
                                strTag = GetT1E1PRIPortName(drgDropl)
                                ' Keeps the first 8 characters of the destination text and appends
                                ' the source port name after two spaces.
                                x = (Strings.Left(dragDropSource, 8)) & "  " & strTag
                                m_nodDestinationIT5K.Text = x
                                'Save the original port name in the Tag property
                                m_nodDestinationIT5K.Tag = drgDropl
                                If m_oDragNode.IsExpanded Then
                                    m_nodDestinationIT5K.Expand()
                                Else
                                    m_nodDestinationIT5K.Collapse()
                                End If
                                m_nodDestinationIT5K.ImageIndex = 3
                                m_nodDestinationIT5K.SelectedImageIndex = 3
                                'This is in the case of 2 T1's on the 706 and
                                'this is covering the case when they migrate a device onto it.
                                PopulatePort(m_nodDestinationIT5K)
                            Else
                                x = m_nodDestinationIT5K.Text
                            End If
                        ElseIf IsNone(m_nodDestinationIT5K.Name) Then
                            'dropped on an open location
                            strTag = GetIT5KBoardNameFromTypeAndSlot(drgDropl, z)
                            x = GetSlotTextFromSlot(z) & strTag
                            m_nodDestinationIT5K.Text = x
                            'Save the original board type in the Tag property
                            m_nodDestinationIT5K.Tag = drgDropl
                            ' Images are chosen by the destination slot number, so m_arrnImages
                            ' must cover every slot that can be dropped on.
                            m_nodDestinationIT5K.ImageIndex = m_arrnImages(z)
                            m_nodDestinationIT5K.SelectedImageIndex = m_arrnImages(z)
                            ' Each placed Single Line Module - 4 is counted.
                            If InStr(x, "Single Line Module - 4") > 0 Then
                                IncrementSLM4Modules()
                            End If
                            PopulateBoard(m_nodDestinationIT5K, z)

                            If m_oDragNode.IsExpanded Then
                                m_nodDestinationIT5K.Expand()
                            Else
                                m_nodDestinationIT5K.Collapse()
                            End If
                        Else
                            'dropped on an occupied location
                            x = m_nodDestinationIT5K.Text
                        End If

                        If m_oDragNode.Nodes.Count > 0 Then
                            ' Copy any children from the board node to IT5K
                            Dim oChildNode As System.Windows.Forms.TreeNode
                            Dim nextChildNode As System.Windows.Forms.TreeNode
                            Dim slot2 As Short
                            Dim port As Short
                            Dim maxPortsperboard As Short
                            Dim maxChildrenPerPort As Short
                            Dim intPortOffset As Short
                            Dim intNewDestinationNodeIndex As Short
                            Dim bDeviceTransferred As Boolean

                            ' Port capacity comes from the destination board text and slot. It
                            ' bounds slot2 in the loop below.
                            maxPortsperboard = CShort(GetMaxPortsPerBoard(x, z))
                            maxChildrenPerPort = CShort(GetMaxChildrenPerPort(x))
                            intPortOffset = 0
                            bDeviceTransferred = False
                            oChildNode = m_oDragNode.FirstNode
                            Do While Not oChildNode Is Nothing
                                ' Slot and port are read from fixed character positions of the
                                ' child text (7-8 and 10-11). Text that is not numeric there makes
                                ' CShort raise an error, which goes to dderr.
                                slot2 = CShort(Mid(oChildNode.Text, 7, 2))
                                'OK, the following should handle 2 T1's on the 706
                                If maxChildrenPerPort = 1 Then
                                    ' With one child per port, port is set to 1 so the capacity
                                    ' test below passes.
                                    port = 1
                                    intNewDestinationNodeIndex = CShort((slot2 - intPortOffset) - 1)
                                Else
                                    port = CShort(Mid(oChildNode.Text, 10, 2))
                                    ' Index of the target port inside the destination board, with
                                    ' the ports of each source slot laid out one after another.
                                    ' For example slot2=3, port=2, offset 0 and 2 children per
                                    ' port give ((3-0)-1)*2+(2-1) = 5. With one child per port the
                                    ' port field is ignored and the index is just slot2-1.
                                    intNewDestinationNodeIndex = CShort((((slot2 - intPortOffset) - 1) * maxChildrenPerPort) + (port - 1))
                                End If

                                ' The child is not advanced in the offset branch, so the same
                                ' child is tested again against the shifted range. For example,
                                ' with 8 ports per board, a first child on slot 10 raises the
                                ' offset to 8 and then lands at index 10-8-1 = 1.
                                If slot2 > maxPortsperboard + intPortOffset Or port > maxChildrenPerPort Then
                                    ' This device is assigned to a port that is not available in the
                                    ' selected board, so skip it. If no devices have been transferred
                                    ' yet, offset the source port numbering instead.
                                    If bDeviceTransferred Then
                                        bAnyDevicesTransferred = True
                                        ' Once any device has moved, the first one that does not
                                        ' fit ends the transfer. It and all later children stay on
                                        ' the Elderix card.
                                        Exit Do 'Only transfer what will fit
                                    ElseIf port > maxChildrenPerPort Then
                                        ' The port does not exist on any board of this type, so
                                        ' this child stays on the Elderix card.
                                        bAnyDevicesTransferred = True
                                        oChildNode = oChildNode.NextNode
                                    Else
                                        intPortOffset = intPortOffset + maxPortsperboard
                                    End If
                                Else
                                    ' Taken before the child is moved, so the walk does not depend
                                    ' on where the child sits afterwards.
                                    nextChildNode = oChildNode.NextNode
                                    'If there is a dual keysets on a T1 module then we need to throw out these devices.
                                    If IsDeviceAllowedOnModule(oChildNode.Text, x) And InStr(oChildNode.Text, "Dual Keysets") = 0 Then
                                        MoveDeviceIntoIT5K(oChildNode, m_nodDestinationIT5K.Nodes(intNewDestinationNodeIndex))

                                        bDeviceTransferred = True
                                    Else
                                        bAnyDevicesTransferred = True
                                    End If
                                    oChildNode = nextChildNode
                                End If
                            Loop
                        End If

                        ' The card leaves the Elderix view only when no device is left on it.
                        ' Otherwise it stays so the remaining devices can be moved later.
                        If Not AnyDevicesOnNode(m_oDragNode) Then
                            'Remove the part number from the CP smartcode i.e CB1908B01 becomes IB01
                            If IsNone(m_nodDestinationIT5K.Name) Or Strings.Left(m_nodDestinationIT5K.Name, 1) = "C" Then
                                ' The new name keeps the destination's second character and the
                                ' dragged card's name after its first two characters.
                                d = "I" & Mid(m_nodDestinationIT5K.Name, 2, 1) & Strings.Right(m_oDragNode.Name, Len(m_oDragNode.Name) - 2)
                                m_nodDestinationIT5K.Name = d
                            End If

                            ' Index is the card's position within its own parent. This removes the
                            ' right node only when the card sits directly under m_nodElderix.
                            m_nodElderix.Nodes.RemoveAt(m_oDragNode.Index)
                        Else
                            ' Assign smart code to board if needed
                            If IsNone(m_nodDestinationIT5K.Name) Then
                                ' With a leading "C", a later drop that empties this card renames
                                ' the destination through the branch above.
                                m_nodDestinationIT5K.Name = "C" & Strings.Right(m_nodDestinationIT5K.Name, Len(m_nodDestinationIT5K.Name) - 1)
                            End If

                            If bAnyDevicesTransferred Then
                                Dim strMessage As String
                                strMessage = drgDropl & vbCrLf & vbCrLf & "One or more of the devices on this card " & "could not be transferred to the 5000 CP database, so " & "the card has been retained in the Elderix view. The " & "port capacity was reached or the device type is not " & "supported on the selected module."

                                MsgBox(strMessage, MsgBoxStyle.Exclamation, "Incomplete Device Transfer")
                            End If
                            ' Expand the source node in case it hasn't been transferred
                            m_oDragNode.Expand()
                        End If
                    End If
                Else ' Dragging 5k item
                    If m_bDroppingOnIPDevices Then
                        ' Handle the case where we are moving from IT5K to IP
                        If m_oDragNode.Nodes.Count > 0 Then
                            ' Convert any children of the board node to IP
                            Dim childNode As System.Windows.Forms.TreeNode

                            childNode = m_oDragNode.FirstNode
                            Do While Not childNode Is Nothing And m_nodIPDevices.Nodes.Count < MetaDatabase.GetMaxIPVoiceChannels()
                                ConvertDeviceToIP(childNode)

                                childNode = childNode.NextNode
                            Loop
                        End If
                    Else ' moving within IT5K
                        If IsPort(m_nodDestinationIT5K.Name) Then
                            MoveNodeWithinIT5K(m_oDragNode, m_nodDestinationIT5K, False)
                        Else
                            ' Swap the two boards: move the children, then exchange
                            ' the texts, names, tags, images and expansion states.
                            MoveNodesWithinIT5K(m_oDragNode, m_nodDestinationIT5K)
                            ' The slot number is part of each board's text, so both texts are
                            ' rebuilt from the other board's type and their own slot.
                            m_nodDestinationIT5K.Text = GetSlotTextFromSlot(z) & GetIT5KBoardNameFromTypeAndSlot(drgDropl, z)

                            ' LS and SL port nodes keep their existing text.
                            If Not IsLSOrSLPorts(m_oDragNode.Text) Then
                                m_oDragNode.Text = GetSlotTextFromSlot(y) & GetIT5KBoardNameFromTypeAndSlot(dragDropSource, y)
                            End If

                            p = m_nodDestinationIT5K.Name
                            d = m_oDragNode.Name
                            ' Every branch below overwrites this name.
                            m_nodDestinationIT5K.Name = "TEMP"
                            x = Strings.Left(p, 1)
                            If x = "N" Or x = "C" Then
                                ' Names starting with N or C are rebuilt for the new slot. For
                                ' example, y = 3 gives "NB03" or "CB03". Other names move across
                                ' unchanged.
                                m_oDragNode.Name = x & "B" & B
                            Else
                                m_oDragNode.Name = p
                            End If

                            x = Strings.Left(d, 1)
                            If x = "N" Or x = "C" Then
                                m_nodDestinationIT5K.Name = x & "B" & strDestSlot
                            Else
                                m_nodDestinationIT5K.Name = d
                            End If

                            strTag = CStr(m_nodDestinationIT5K.Tag)
                            m_nodDestinationIT5K.Tag = m_oDragNode.Tag
                            m_oDragNode.Tag = strTag

                            ' Holds the destination image before it is overwritten, to give it to
                            ' the dragged node.
                            i = CShort(m_nodDestinationIT5K.ImageIndex)

                            m_nodDestinationIT5K.ImageIndex = m_oDragNode.ImageIndex
                            m_nodDestinationIT5K.SelectedImageIndex = m_oDragNode.ImageIndex

                            m_oDragNode.ImageIndex = i
                            m_oDragNode.SelectedImageIndex = i

                            ' Read before the destination's expansion is changed to match the
                            ' dragged node.
                            bNodeExpanded = m_nodDestinationIT5K.IsExpanded
                            If m_oDragNode.IsExpanded Then
                                m_nodDestinationIT5K.Expand()
                            Else
                                m_nodDestinationIT5K.Collapse()
                            End If

                            If bNodeExpanded Then
                                m_oDragNode.Expand()
                            Else
                                m_oDragNode.Collapse()
                            End If
                        End If
                    End If
                End If
            Else ' Transfer the selected items
                ' Store the parent so we can remove it if it becomes empty
                Dim nodParentOfProcessed As System.Windows.Forms.TreeNode
                Dim selNode As System.Windows.Forms.TreeNode
                ' Captured before any node moves, while the first selected node still has its
                ' original parent. Collection indexes start at 1.
                nodParentOfProcessed = m_colSelected.Item(1).Parent

                Dim nodCurrent As System.Windows.Forms.TreeNode
                Dim oEnumerator As System.Collections.IEnumerator
                Dim nextSibling As System.Windows.Forms.TreeNode
                Dim ipBoard As System.Windows.Forms.TreeNode
                nodCurrent = m_nodDestinationIT5K

                ' This ends only because SetNodeSelected(selNode, False) below takes each
                ' processed node out of m_colSelected.
                Do While Not (m_colSelected.Count = 0)
                    selNode = m_colSelected.Item(1)
                    ' process the selected node with the lowest text first
                    oEnumerator = m_colSelected.GetEnumerator()

                    Do While oEnumerator.MoveNext()
                        nextSibling = CType(oEnumerator.Current, System.Windows.Forms.TreeNode)
                        ' The order is the string order of the texts, not numeric order.
                        If nextSibling.Text < selNode.Text Then
                            selNode = nextSibling
                        End If
                    Loop

                    ' dispose enumerator if necessary
                    If TypeOf oEnumerator Is System.IDisposable Then
                        CType(oEnumerator, System.IDisposable).Dispose()
                    End If

                    SetNodeSelected(selNode, False) 'set to False to remove deleted nodes from collection

                    ' Add this to 5k
                    If m_bDroppingOnIPDevices Then
                        ' When the IP list is full, each remaining selected device is counted as
                        ' not transferred.
                        If m_nodIPDevices.Nodes.Count < MetaDatabase.GetMaxIPVoiceChannels() Then
                            If ConvertDeviceToIP(selNode) = eATOIPDialogResults.NO_TRANSFER Then
                                bAnyDevicesTransferred = True
                            End If
                        Else
                            bAnyDevicesTransferred = True
                        End If
                    Else ' moving devices to IT5K tree
                        'If the node that we drop onto is an open board location,
                        'install a T1/E1/PRI module there.
                        If IsBoard(nodCurrent.Name) And IsNone(nodCurrent.Name) Then
                            InstallModule("T1/E1/PRI Module", nodCurrent)
                            nodCurrent.Expand()
                        End If

                        ' we want to keep track of whether any devices were not transferred for any reason.
                        ' Reset in case more than one device is dropped onto the current board
                        bDroppingOnExistingModule = False
                        ' In VB, And binds tighter than Or, so this reads IsBoard(...) Or
                        ' (IsPort(...) And IsDevice(...)). Every call is evaluated because neither
                        ' operator short-circuits.
                        If IsBoard(nodCurrent.Name) Or IsPort(nodCurrent.Name) And IsDevice(selNode.Name) Then
                            'if the selected node is allowed on the selected module,
                            If IsDeviceAllowedOnModule(selNode.Text, nodCurrent.Text) Then
                                ' Nothing here means the module is full. The device is then
                                ' counted as not transferred.
                                m_nodDestinationIT5K = GetFirstOpenLocation(nodCurrent)
                                If m_nodDestinationIT5K Is Nothing Then
                                    bDroppingOnExistingModule = True
                                End If
                            Else
                                bDroppingOnExistingModule = True
                            End If
                        End If

                        ' True here means the device cannot be placed on this module. It is only
                        ' counted, and the loop goes on to the next selected node.
                        If bDroppingOnExistingModule Then
                            bAnyDevicesTransferred = True
                        Else
                            If m_bDraggingElderix Then
                                If InStr(nodParentOfProcessed.Text, "Analog") Then
                                    If Not ConfirmAnalogConversion(selNode.Text) Then
                                        Exit Do
                                    End If
                                End If

                                ' Multiple analog keysets must be considered special (because of the flags).
                                ' If there is room on the board, put the aux on the next port.  If
                                ' there is not room, put the aux on another board, if possible.
                                If InStr(selNode.Text, "Dual Keysets") Then
                                    ipBoard = GetNextOpenLocation(m_nodDestinationIT5K)
                                    If ipBoard Is Nothing Then
                                        ipBoard = GetFirstOpenLocation(m_nodDestinationIT5K.Parent) ' get first open on *different* board
                                    End If

                                    If ipBoard Is Nothing Then
                                        bAnyDevicesTransferred = True
                                    Else
                                        MoveDualAnalogKeysetIntoIT5K(selNode, m_nodDestinationIT5K, True)
                                        MoveDualAnalogKeysetIntoIT5K(selNode, ipBoard, False)
                                    End If
                                Else
                                    MoveDeviceIntoIT5K(selNode, m_nodDestinationIT5K)
                                End If
                            Else
                                MoveNodeWithinIT5K(selNode, m_nodDestinationIT5K, False)
                            End If

                            ' Expand the current board if the device came from a different board
                            If Mid(nodCurrent.Name, 2, 1) <> Mid(selNode.Name, 2, 1) Then 'BoardNum of current, selected
                                nodCurrent.Expand()
                            End If
                        End If
                    End If
                Loop

                ' Remove the source folder from the Elderix view if it is now empty
                If (IsBoard(nodParentOfProcessed.Name) Or nodParentOfProcessed.Name = KEY_UNUSED_IP_DEVICES) And Not AnyDevicesOnNode(nodParentOfProcessed) Then
                    If m_bDraggingElderix Then
                        If nodParentOfProcessed.Name = KEY_UNUSED_IP_DEVICES Then
                            m_nodElderix.Nodes.RemoveAt(nodParentOfProcessed.Index)
                            ' The folder is gone from the tree, so its reference is cleared too.
                            m_nodUnusedIP = Nothing
                        Else
                            RemoveNodeFromElderix(nodParentOfProcessed, KEY_EXCLUDED)
                        End If
                    End If
                End If

                If bAnyDevicesTransferred Then
                    If m_bDroppingOnIPDevices Then
                        Dim strMessage As String
                        strMessage = "One or more of the selected devices could not be converted to IP. The IP Device limit was reached or a device type could not be converted."

                        MsgBox(strMessage, MsgBoxStyle.Exclamation, "Incomplete Device Transfer")
                    Else
                        Dim strMessage As String
                        strMessage = "One or more of the selected devices could not be transferred to the 5000 CP database. The port capacity was reached or the device type is not supported on the selected module."
                        MsgBox(strMessage, MsgBoxStyle.Exclamation, "Incomplete Device Transfer")
                    End If
                End If
            End If
        End If
ExitDragDrop:
        CleanupAfterDragDrop()
        Exit Sub
dderr:
        ' HandleException returning True retries the failing statement. Otherwise the drop ends
        ' through cleanup.
        If HandleException("tvIT5K_DragDrop") Then Resume
        Resume ExitDragDrop
    End Sub
	
	Private Sub tvElderix_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvElderix.MouseDown
		
		If eventArgs.Button = System.Windows.Forms.MouseButtons.Left Then
			HandleElderixClick(tvElderix.GetNodeAt(eventArgs.X, eventArgs.Y))
		End If
	End Sub
	
	Private Sub HandleElderixClick(ByRef nodClicked As System.Windows.Forms.TreeNode)
		' A second press while the timer runs counts as a double click. DoDragDrop below does not
		' return until the drag ends, so clicks are tracked here.
		If bDoubleClick Then 'Double clicking...stop workaround timer from raising event and handle as double click
			bDoubleClick = False
			tmrDoubleClick.Enabled = False
			HandleDoubleClick()
		Else
			bDoubleClick = True
			tmrDoubleClick.Enabled = True
			m_oNodeJustClicked = nodClicked
			If Not m_oNodeJustClicked Is Nothing Then
				' Nodes that cannot be dragged still start the double-click timer.
				If Not CanElderixNodeBeDragged(m_oNodeJustClicked) Then Exit Sub
				
				' The selection is updated with the current modifier keys before dragging, so the
				' drop works on it.
				AdjustSelection(m_oNodeJustClicked, System.Windows.Forms.Control.ModifierKeys)
				m_oDragNode = m_oNodeJustClicked
				m_nodForDoubleClick = m_oNodeJustClicked
				' Blocks until the drop finishes or is cancelled.
				tvElderix.DoDragDrop(m_oNodeJustClicked, System.Windows.Forms.DragDropEffects.Move)
			End If
		End If
	End Sub
	
	Private Sub tvIT5K_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvIT5K.MouseDown
		HandleIT5KClick(tvIT5K.GetNodeAt(eventArgs.X, eventArgs.Y), eventArgs.Button)
	End Sub
	
	
End Class
