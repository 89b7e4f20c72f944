' Decides, on each mouse move over the IT5K tree, whether the dragged node may be dropped on the
' node under the pointer. The dragged node can be a board, port or device, or several selected
' items. The drag-over handler tests the candidate against many rules; any failed rule clears it
' and usually writes a reason to lblStatus. A surviving candidate is highlighted, gets the Move
' effect, starts the hover timer and is kept in m_nodDestinationIT5K so the next event can
' un-highlight it or tell that the target changed. DragEnter accepts Move on both trees, and a
' drop on the Elderix tree removes the dragged node from its source tree using the shared drag
' fields (m_oDragNode, m_bDraggingElderix, m_bDraggingBoard).
Option Strict Off
Option Explicit On

Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every DragOver event on tvIT5K, so the verdict is recomputed each time the pointer
    ''' moves, based on m_oDragNode, m_colSelected and the drag flags set when the drag began.
    ''' </summary>
    Private Sub tvIT5K_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvIT5K.DragOver
        ' Any runtime error, such as CShort on a non-numeric slot text, goes to HandleException; a
        ' True result resumes at the failing line, otherwise the handler exits quietly.
        On Error GoTo ErrorHandler

        Dim sA As Short
        Dim sB As Short
        Dim sFirst As Short
        Dim bHit As Boolean
        Dim nodOver As System.Windows.Forms.TreeNode
        Dim item As Object
        Dim vTemp As Object
        Dim dCurrentDevices As Double
        Dim nodSample As System.Windows.Forms.TreeNode
        Dim strBoardName As String
        Dim slotTemp As String
        Dim strA As String
        Dim strB As String
        Dim cardRefType As String
        Dim cardDestType As String


        nodOver = Nothing
        nodSample = Nothing

        ' e.X and e.Y are screen coordinates, so they are converted to client coordinates before
        ' hit-testing; GetNodeAt gives Nothing over blank space, which skips every rule and ends
        ' in DragDropEffects.None.
        nodOver = tvIT5K.GetNodeAt(tvIT5K.PointToClient(New System.Drawing.Point(e.X, e.Y)))

        If Not nodOver Is Nothing Then
            ' m_nodDestinationIT5K is set from nodOver at the end, so it is non-Nothing only after
            ' an accepted target; staying on that same node skips re-validation and keeps the
            ' earlier acceptance and highlight.
            If IsSameNode(m_nodDestinationIT5K, nodOver) = False Then
                ' Hovering over the dragged node itself is rejected without changing the status
                ' text.
                If nodOver.Name = m_oDragNode.Name Then
                    nodOver = Nothing
                ElseIf nodOver.Name = KEY_IT5K Then
                    nodOver = Nothing
                Else

                    strA = m_oDragNode.Text
                    strB = nodOver.Text

                    If IsBoard(m_oDragNode.Name) Or IsPort(m_oDragNode.Name) Then
                        ' The slot number is parsed from the node text; sA and sB stay 0 when the
                        ' node is neither a board nor a port.
                        slotTemp = GetSlotFromText(strA)
                        sA = CShort(slotTemp)
                    End If

                    If IsBoard(nodOver.Name) Or IsPort(nodOver.Name) Then
                        slotTemp = GetSlotFromText(strB)
                        sB = CShort(slotTemp)
                        ' sFirst counts open locations on the destination, capped at 2: 0 means
                        ' none, 1 exactly one, 2 two or more. A module with one free port has a
                        ' first open location but no next one, so sFirst = 1.
                        vTemp = GetFirstOpenLocation(nodOver)

                        If vTemp Is Nothing Then
                            sFirst = 0
                        ElseIf GetNextOpenLocation(vTemp) Is Nothing Then
                            sFirst = 1
                        Else
                            sFirst = 2
                        End If

                    End If

                    'If Elderix is dragging on module or port, changes to cards
                    If IsPort(m_oDragNode.Name) Then
                        cardRefType = "port"
                    ElseIf IsBoard(m_oDragNode.Name) Then
                        If m_bDraggingElderix Then
                            ' The same board kind is named "card" in messages when it comes from
                            ' the Elderix tree and "module" when it comes from the IT5K tree.
                            cardRefType = "card"
                        Else
                            cardRefType = "module"
                        End If
                    Else
                        cardRefType = "device"
                    End If

                    If IsPort(nodOver.Name) Then
                        ' Destination nouns never use "card": any board under the pointer is
                        ' reported as a "module".
                        cardDestType = "port"
                    ElseIf IsBoard(nodOver.Name) Then
                        cardDestType = "module"
                    Else
                        cardDestType = "device"
                    End If

                    ' This is a substring test on the destination text, so any node whose text
                    ' contains STR_IP_DEVICES counts. The result is stored in a field, not a
                    ' local.
                    m_bDroppingOnIPDevices = (InStr(strB, STR_IP_DEVICES) > 0)

                    ' With more than one selected item, the whole selection is judged as a group,
                    ' and m_oDragNode stands in only for the parent comparison.
                    If m_colSelected.Count > 1 Then
                        'dragging multiple devices
                        If m_bDroppingOnIPDevices Then
                            'hit "IP Devices" node
                            If MetaDatabase.GetMaxIPVoiceChannels = m_nodIPDevices.Nodes.Count Then
                                'no room for more IP devices
                                nodOver = Nothing
                                ' Equality with the maximum means every IP channel is already
                                ' used.
                                lblStatus.Text = " The IP device limit has been reached"
                            ElseIf ASelectedItemCanBeIP() = False Then
                                nodOver = Nothing
                                ' Rejected when no selected item at all is able to become an IP
                                ' device.
                                lblStatus.Text = " None of the selected devices can be converted to IP"
                            ElseIf MetaDatabase.GetMaxIPVoiceChannels - m_nodIPDevices.Nodes.Count < MinimumIPDevicesRequiredForSelectedGroup Then
                                nodOver = Nothing '    disallow the action
                                ' Free capacity is the maximum minus the current count; with a
                                ' maximum of 16 and 15 IP devices, 1 remains, which is below a
                                ' group minimum of 2.
                                lblStatus.Text = " This device conversion requires at least 2 IP Devices"
                            End If
                        Else
                            'hit a different, non-device node
                            If Not IsBoard(nodOver.Name) And Not IsPort(nodOver.Name) Then
                                'hit a group heading node
                                nodOver = Nothing
                                ' Group headings and plain device nodes cannot take a group; only
                                ' boards and ports pass here.
                                lblStatus.Text = " A group of devices cannot be placed in this location"
                            ElseIf IsNone(nodOver.Name) Then
                                nodOver = Nothing
                                ' A None board or port is an uninstalled location, so a group
                                ' cannot be placed there.
                                lblStatus.Text = " A group of devices can only be placed on an installed module or port"
                            ElseIf nodOver.Name = m_oDragNode.Parent.Name Then
                                'picked same previously slotted location on same module as dragged from
                                nodOver = Nothing
                                ' Dropping back on the module or port the drag started from is
                                ' rejected.
                                lblStatus.Text = " This group of devices is already on this " & cardDestType
                            ElseIf sFirst = 0 Then
                                'hit a free port on a module which appear to be full (universal module)
                                'first free port found is 2
                                nodOver = Nothing
                                ' sFirst = 0 means GetFirstOpenLocation found nothing free on this
                                ' destination.
                                lblStatus.Text = " This " & cardDestType & " is full"
                            Else
                                ' One allowed item is enough to accept the group; the loop runs to
                                ' the end, but bHit never returns to False once it is set.
                                bHit = False
                                For Each item In m_colSelected
                                    'if ANY of the selected items is allowed in that location, flag it as ok to drop
                                    If IsDeviceAllowedOnModule(item.Text, strB) Then
                                        bHit = True
                                    End If
                                Next

                                If bHit = False Then
                                    'before installing devices, and converting to Elderix, alert the user
                                    'if none of the selected devices is allowed on the module *in this location*
                                    nodOver = Nothing
                                    lblStatus.Text = " None of the selected devices can be installed on this type of module in this location"
                                ElseIf sFirst = 1 And MinimumIPDevicesRequiredForSelectedGroup() = 2 Then
                                    nodOver = Nothing
                                    ' Exactly one free location fails when the group needs at
                                    ' least two.
                                    lblStatus.Text = " This device transfer requires at least 2 ports"
                                End If
                            End If
                        End If
                    Else
                        'dragging only 1 device or board
                        If m_bDraggingBoard Or IsPort(m_oDragNode.Name) Then

                            'hit "IP Devices" node
                            If m_bDroppingOnIPDevices Then
                                ' Dropping a single board or port on IP Devices would convert its
                                ' child devices, so capacity is checked first.
                                If MetaDatabase.GetMaxIPVoiceChannels = m_nodIPDevices.Nodes.Count Then
                                    'no room for more IP devices
                                    nodOver = Nothing
                                    lblStatus.Text = " The IP device limit has been reached"
                                Else
                                    ' The dragged text must name a digital, keyset or SL type, and
                                    ' at least one child must be able to become IP; failing either
                                    ' test rejects.
                                    If (InStr(strA, STR_DIGITAL) = 0 And InStr(strA, STR_KEYSET) = 0 And InStr(strA, STR_SL) = 0) Or Not (AChildCanBeIP(m_oDragNode)) Then
                                        nodOver = Nothing
                                        lblStatus.Text = " No devices on this " & cardRefType & " can be converted to IP"
                                    Else
                                        ' dCurrentDevices holds the free IP channel count, not the
                                        ' number of devices, and is compared with the minimum the
                                        ' board's children need.
                                        dCurrentDevices = MetaDatabase.GetMaxIPVoiceChannels - m_nodIPDevices.Nodes.Count
                                        If dCurrentDevices < MinimumIPDevicesRequiredForBoard(m_oDragNode) Then
                                            nodOver = Nothing    'disallow the action
                                            lblStatus.Text = " This device conversion requires at least 2 IP Devices"
                                        End If
                                    End If
                                End If
                            Else
                                'hit a non-board node
                                If Not IsBoard(nodOver.Name) And Not IsPort(nodOver.Name) Then
                                    'hit a group heading node
                                    nodOver = Nothing
                                    ' Boards and ports may only land on other boards or ports,
                                    ' never on headings or devices.
                                    lblStatus.Text = " A " & cardRefType & " cannot be placed in this location"
                                ElseIf Not IsBoardAllowedInSlot(strA, sB, nodOver.Parent.Text) Then
                                    ' The slot rule uses the dragged type, the destination slot sB
                                    ' and the text of the destination's parent.
                                    nodOver = Nothing
                                    lblStatus.Text = " This type of " & cardRefType & " is not allowed in this location"
                                ElseIf m_bDraggingElderix Then
                                    ' An Elderix card may go on an occupied location only when that
                                    ' location accepts it and both have the same type. Empty
                                    ' (None) locations skip this test.
                                    If Not IsNone(nodOver.Name) And (Not ElderixBoardAllowedOnNode(nodOver, strA) Or Not IsSameType(strA, strB)) Then
                                        nodOver = Nothing
                                        lblStatus.Text = " An Elderix card can only be placed in an Uninstalled location or on an unpopulated module or port of the same type"
                                        'nodOver is an existing card; Elderix card will be added to this
                                    ElseIf m_oDragNode.Nodes.Count > 0 Then
                                        bHit = False
                                        ' Nodes.Count > 0 guarantees FirstNode is set, so the Do
                                        ' loop's first test has a node. It stops at the first
                                        ' child allowed on the board named by the dragged type and
                                        ' destination slot sB, and it ends when NextNode returns
                                        ' Nothing.
                                        nodSample = m_oDragNode.FirstNode
                                        strBoardName = GetIT5KBoardNameFromTypeAndSlot(strA, sB)
                                        Do
                                            If IsDeviceAllowedOnModule(nodSample.Text, strBoardName) Then
                                                bHit = True
                                                Exit Do
                                            Else
                                                nodSample = nodSample.NextNode
                                            End If
                                        Loop Until nodSample Is Nothing
                                        If NOT bHit Then
                                            'before installing devices, and converting to Elderix, alert the user
                                            'if none of the selected devices is allowed on the module *in this location*
                                            nodOver = Nothing
                                            lblStatus.Text = " No devices on this card can be installed on this type of module in this location"
                                        End If
                                    End If
                                Else 'Dragging IT5K board to new location (not IP devices, not Elderix)
                                    ' A port dropped on a board is checked for same parent,
                                    ' uninstalled board, type fit and free room in that order; a
                                    ' None board passes with no further test.
                                    If IsPort(m_oDragNode.Name) And IsBoard(nodOver.Name) Then
                                        If m_oDragNode.Parent.Name = nodOver.Name Then
                                            nodOver = Nothing
                                            lblStatus.Text = " This port is already on this module"
                                        ElseIf IsNone(nodOver.Name) Then

                                        ElseIf Not IsDeviceAllowedOnModule(m_oDragNode.Text, nodOver.Text) Then
                                            nodOver = Nothing
                                            lblStatus.Text = " This type of port is not allowed in this location"
                                        ElseIf sFirst = 0 Then
                                            nodOver = Nothing
                                            lblStatus.Text = " This module is full"
                                        End If
                                    ElseIf IsPort(m_oDragNode.Name) And IsPort(nodOver.Name) Or (IsBoard(m_oDragNode.Name) And IsBoard(nodOver.Name)) Then
                                        'should be allowed to swap IT5K modules any time
                                        If Not IsBoardAllowedInSlot(nodOver.Text, sA, m_oDragNode.Parent.Text) Then
                                            nodOver = Nothing
                                            lblStatus.Text = " These " & cardRefType & "s cannot swap locations"
                                        End If
                                    ElseIf IsBoard(m_oDragNode.Name) And IsPort(nodOver.Name) Then
                                        ' A module can never be dropped on a port.
                                        nodOver = Nothing
                                        lblStatus.Text = " This type of module is not allowed in this location"
                                    End If
                                End If
                            End If
                        ElseIf m_bDroppingOnIPDevices Then
                            ' A single device dragged to IP Devices must not already be there.
                            If m_oDragNode.Parent.Name = KEY_IP_DEVICES Then
                                nodOver = Nothing
                                lblStatus.Text = " This device is already an IP device"
                                'make an IT5K digital device dropped on 5000CP in an invalid location give the error that it can't be converted to IP
                                'get all the digital devices - make sure it isn't one of them
                            ElseIf InStr(strA, STR_KEYSET) = 0 _
                                    And InStr(strA, STR_DIGITAL) = 0 _
                                    And InStr(strA, STR_SL) = 0 _
                                    And IsNumeric(Strings.Left(strA, 1)) Or InStr(strA, STR_DID) > 0 Then
                                ' Since And binds tighter than Or, this rejects when the text
                                ' lacks the keyset, digital and SL markers and starts with a
                                ' digit, or whenever it contains STR_DID.
                                nodOver = Nothing
                                lblStatus.Text = " This " & cardRefType & " cannot be converted to IP"
                            ElseIf MetaDatabase.GetMaxIPVoiceChannels = m_nodIPDevices.Nodes.Count Then
                                nodOver = Nothing
                                lblStatus.Text = " The IP device limit has been reached"
                            ElseIf MetaDatabase.GetMaxIPVoiceChannels = m_nodIPDevices.Nodes.Count + 1 And InStr(strA, "Dual") > 0 Then
                                nodOver = Nothing
                                lblStatus.Text = " This device conversion requires at least 2 IP Devices"
                            End If
                        Else
                            ' A single device dropped on a board or port is checked for same
                            ' parent, type fit, free room and the two-port need of Dual Keysets,
                            ' in that order.
                            If IsBoard(nodOver.Name) Or IsPort(nodOver.Name) Then
                                If nodOver.Name = m_oDragNode.Parent.Name Then
                                    nodOver = Nothing
                                    lblStatus.Text = " This " & cardRefType & " is already on this " & cardDestType
                                ElseIf Not IsDeviceAllowedOnModule(strA, strB) Then
                                    nodOver = Nothing
                                    lblStatus.Text = " This type of " & cardRefType & " is not allowed on this type of " & cardDestType
                                ElseIf sFirst = 0 Then
                                    nodOver = Nothing
                                    lblStatus.Text = " This " & cardDestType & " is full"
                                ElseIf InStr(strA, "Dual Keysets") > 0 And sFirst = 1 Then
                                    nodOver = Nothing
                                    lblStatus.Text = " This device transfer requires at least 2 ports"
                                End If
                            ElseIf Not IsNumeric(Strings.Left(strA, 1)) Then
                                ' Reached for a device target when the dragged text does not start
                                ' with a digit; every path in this branch sets a message and then
                                ' rejects.
                                If nodOver.Parent.Name = KEY_IP_DEVICES Then               'No Swapping of IP Devices
                                    If m_bDraggingElderix Then
                                        lblStatus.Text = " Since IP devices have no ""location,"" they must be dropped on the IP Devices group heading, not on another IP device"
                                    Else
                                        lblStatus.Text = " IP devices do not have locations in the 5000 CP, so they cannot be swapped"
                                    End If
                                ElseIf m_oDragNode.Tag = "" Then
                                    lblStatus.Text = " An IP device cannot be converted to non-IP"
                                Else
                                    lblStatus.Text = " An IP device cannot be converted to non-IP"
                                End If
                                ' The rejection is shared by all three messages above.
                                nodOver = Nothing
                            Else 'destination is digital
                                ' Devices under the IP Devices heading cannot be targets; the
                                ' message depends on whether the dragged device could become IP at
                                ' all.
                                If nodOver.Parent.Name = KEY_IP_DEVICES Then               'No Swapping of IP Devices
                                    nodOver = Nothing
                                    If DeviceCanBeIP(m_oDragNode) Then
                                        lblStatus.Text = " Since IP devices have no ""location,"" they must be dropped on the IP Devices group heading, not on another IP device"
                                    Else
                                        lblStatus.Text = " This " & cardRefType & " cannot be converted to IP"
                                    End If
                                ElseIf m_bDraggingElderix And Not IsNone(nodOver.Name) Then
                                    ' Elderix devices may only go to an empty (None) location.
                                    nodOver = Nothing
                                    lblStatus.Text = " An Elderix device must be placed in an empty location"
                                ElseIf Not IsDeviceAllowedOnModule(strA, nodOver.Parent.Text) Then
                                    ' For a device target, the module is the destination's parent,
                                    ' so its text is what the type is checked against.
                                    nodOver = Nothing
                                    lblStatus.Text = " This type of " & cardRefType & " is not allowed on this type of module"
                                ElseIf Not IsNone(nodOver.Name) Then
                                    'destination node is not empty; swapping
                                    If Not IsDeviceAllowedOnModule(nodOver.Text, m_oDragNode.Parent.Text) Then
                                        nodOver = Nothing
                                        lblStatus.Text = " These devices cannot be swapped"
                                    End If
                                ElseIf InStr(strA, "Dual Keysets") And (sFirst = 1) Then
                                    ' With Option Strict Off, the InStr position is bitwise-Anded
                                    ' with the Boolean, where True is -1. A position of 5 And -1
                                    ' gives 5, which is nonzero, so the test holds only when the
                                    ' text contains "Dual Keysets" and sFirst is 1.
                                    nodOver = Nothing
                                    lblStatus.Text = " There is only one vacant port on this module - Dual Keysets requires two"
                                End If 'destination is/is not immediately in a module
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If Not m_nodDestinationIT5K Is Nothing Then
            If nodOver Is Nothing Then
                ' The previous target is restored to normal colours when the new verdict is a
                ' rejection, or when the pointer has moved to a node with a different Name.
                m_nodDestinationIT5K.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
                m_nodDestinationIT5K.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            ElseIf Not m_nodDestinationIT5K.Name = nodOver.Name Then
                m_nodDestinationIT5K.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)
                m_nodDestinationIT5K.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
            End If
        End If

        If Not nodOver Is Nothing Then
            If Not m_nodDestinationIT5K Is Nothing Then
                If Not m_nodDestinationIT5K.Name = nodOver.Name Then
                    ' A node that keeps the same Name as the previous target keeps its existing
                    ' highlight and is not repainted.
                    nodOver.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Highlight)
                    nodOver.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.HighlightText)
                End If
            Else
                nodOver.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Highlight)
                nodOver.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.HighlightText)
            End If
        End If

        If nodOver Is Nothing Then
            ' A rejection also stops the hover timer and forgets the hovered node, so no hover
            ' action fires for an invalid target.
            e.Effect = System.Windows.Forms.DragDropEffects.None
            tmrHover.Enabled = False
            m_nodHover = Nothing
        Else
            e.Effect = System.Windows.Forms.DragDropEffects.Move
            ' "Ready" replaces any message written earlier in this event.
            lblStatus.Text = " Ready"
            If m_nodDestinationIT5K Is Nothing Then
                ' The hover timer restarts only when the target changes, so resting on one node
                ' does not restart it on every DragOver.
                m_nodHover = nodOver
                tmrHover.Enabled = True
            ElseIf Not m_nodDestinationIT5K.Name = nodOver.Name Then
                m_nodHover = nodOver
                tmrHover.Enabled = True
            End If
        End If

        ' A rejected verdict stores Nothing, so the next event sees no accepted target and
        ' validates again.
        m_nodDestinationIT5K = nodOver
        ' Only the tree under the pointer auto-scrolls. The Elderix tree's scroll timer is stopped.
        tmrElderixScroll.Enabled = False
        ' The IT5K scroll timer, the tree height and the pointer's client Y are passed to
        ' HandleScroll.
        HandleScroll(tmrIT5KScroll, tvIT5K.Height, tvIT5K.PointToClient(New System.Drawing.Point(e.X, e.Y)).Y)

ExitHere:
        Exit Sub
ErrorHandler:
        ' Resume retries the failing statement when HandleException returns True; otherwise the
        ' handler leaves through ExitHere.
        If HandleException("tvIT5K_DragOver") Then Resume
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Both trees accept every drag on entry; for tvIT5K, the decision for each target is made in
    ''' the DragOver handler above.
    ''' </summary>
    Private Sub TreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvIT5K.DragEnter, tvElderix.DragEnter
        e.Effect = System.Windows.Forms.DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' A drop on the Elderix tree removes the dragged node from the tree it came from, based on the
    ''' drag flags.
    ''' </summary>
    Public Sub TreeView_DragDropElderix(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvElderix.DragDrop
        On Error GoTo ErrorHandler
        ' Nothing is removed unless a destination node is recorded for the Elderix tree.
        If Not m_nodDestinationElderix Is Nothing Then
            ' For a drag from the Elderix tree, a board is removed to KEY_EXCLUDED. A device that
            ' is the only child of its parent has its parent removed in its place; otherwise only
            ' the device is removed.
            If m_bDraggingElderix Then
                If m_bDraggingBoard Then
                    RemoveNodeFromElderix(m_oDragNode, KEY_EXCLUDED)
                ElseIf m_oDragNode.Parent.Nodes.Count = 1 Then
                    RemoveNodeFromElderix(m_oDragNode.Parent, KEY_EXCLUDED)
                Else
                    RemoveNodeFromElderix(m_oDragNode, KEY_EXCLUDED)
                End If
            ElseIf m_bDraggingBoard Then
                ' For a drag from the IT5K tree, boards and devices each go through their own IT5K
                ' removal routine.
                RemoveBoardFromIT5K(m_oDragNode)
            Else
                RemoveDeviceFromIT5K(m_oDragNode, "", "")
            End If
        End If
ExitHere:
        ' Both the normal path and the error path reach ExitHere, so the drag cleanup runs after
        ' every drop, even when a removal fails.
        CleanupAfterDragDrop()
Exit Sub
ErrorHandler:
        ' The label passed to HandleException is "tvElderix_DragDrop", not this method's name.
        If HandleException("tvElderix_DragDrop") Then Resume
        Resume ExitHere
    End Sub

End Class
