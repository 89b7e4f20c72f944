' Keeps a multi-selection of tree nodes in the keyed collection m_colSelected. Selected nodes are
' painted in highlight colours, and nodes that leave the selection get window colours back.
' AdjustSelection turns a click and its Ctrl or Shift state into calls to SetNodeSelected and
' ClearSelectedNodes, then records the dragged node and whether it is a board. Nodes are keyed and
' compared by Name throughout, and m_nodLastSelectedItem is the anchor for Shift ranges. Helper
' routines switch device names between two forms depending on the parent node's text, and a timer
' closes the double-click window.
Partial Friend Class frConfigure
    Inherits System.Windows.Forms.Form

#Region "Constants"
#End Region

#Region "Member Variables"
    'Drag-drop stuff
    'Multiselect stuff
#End Region

#Region "Private Routines"
    ''' <summary>
    ''' bState picks the action: 1 selects, 0 deselects, and 2 toggles by becoming 1 or 0 depending
    ''' on whether the node is already collected. Boards are never added, and selecting an
    ''' already-selected node or deselecting an unselected one changes nothing.
    ''' </summary>
    Private Sub SetNodeSelected(ByRef Node As Object, Optional ByRef bState As Short = 1)
        ' Resume Next stays in force for the lookup so that a missing key leaves colItem as
        ' Nothing instead of raising an error.
        On Error Resume Next
        Dim colItem As Object
        Dim bIsBoard As Boolean
        'Make sure it's not already selected
        colItem = m_colSelected.Item(Node.Name)
        On Error GoTo Err_Renamed
        If bState = 2 Then
            If colItem Is Nothing Then
                bState = 1
            Else
                bState = 0
            End If
        End If
        If bState = 1 Then
            bIsBoard = IsBoard(Node.Name)
            If Not bIsBoard Then
                'Remember the last selected item
                m_nodLastSelectedItem = Node
                If colItem Is Nothing Then
                    'Add the node to the collection
                    m_colSelected.Add(Node, Node.Name)
                    Node.BackColor = Color.FromKnownColor(KnownColor.Highlight) 'SystemColors.Highlight
                    Node.ForeColor = Color.FromKnownColor(KnownColor.HighlightText) 'SystemColors.HighlightText
                End If
            End If
        Else
            ' Deselecting drops the Shift anchor when it is this node, so AdjustSelection falls
            ' back to the first collected item.
            If Not colItem Is Nothing Then
                'Remove the node from the collection
                m_colSelected.Remove(Node.Name)
                Node.BackColor = Color.FromKnownColor(KnownColor.Window) 'SystemColors.Window
                Node.ForeColor = Color.FromKnownColor(KnownColor.WindowText) 'SystemColors.WindowText
                'If it is the last selected item, clear it
                If Not m_nodLastSelectedItem Is Nothing Then
                    If (m_nodLastSelectedItem.Name = Node.Name) Then _
                        m_nodLastSelectedItem = Nothing
                End If
            End If
        End If
        Exit Sub
        'Err Handler
Err_Renamed:
        ' When the handler returns True, the failing statement is retried.
        If (HandleException("SetNodeSelected")) Then Resume
    End Sub
    Private Sub ClearSelectedNodes()
        On Error Resume Next
        Dim nodCurr As TreeNode
        For Each nodCurr In m_colSelected
            nodCurr.BackColor = Color.FromKnownColor(KnownColor.Window) 'SystemColors.Window
            nodCurr.ForeColor = Color.FromKnownColor(KnownColor.WindowText) 'SystemColors.WindowText
            ' An abort leaves the loop before Clear, so nodes that were already repainted stay in
            ' the collection.
            If m_bAbort Then Exit Sub
        Next nodCurr
        m_colSelected.Clear()
    End Sub
    Private Sub AdjustSelection(ByRef nodDrag As TreeNode, ByVal keysModifier As Keys)
        'Purpose: adjust selection according to CTRL or SHIFT being pressed or not
        'When SHIFT is pressed, select range except groups and boards
        'When CTRL is pressed, add a single item to selection
        'Without modifier, clear current selection
        'If Node is in selection and no modifier is pressed, it will be selected
        'when you release the mouse button
        Dim nodCurr As TreeNode
        Dim bDown As Boolean
        Dim nodDragMark As TreeNode
        ' Cleared on every call; it is set again only when an already-selected node is clicked
        ' without modifiers.
        m_oClickedSelectedNode = Nothing
        If (keysModifier And (Keys.Control Or Keys.Shift)) = 0 Then
            'No modifiers
            On Error Resume Next
            nodDragMark = m_colSelected.Item(nodDrag.Name)
            On Error GoTo Err_Renamed
            If (nodDragMark Is Nothing) Then
                'Deselect all
                ClearSelectedNodes()
                'Select dragged
                SetNodeSelected(nodDrag)
            Else
                m_oClickedSelectedNode = nodDrag
            End If
        Else
            ' Modifier clicks only extend a selection whose first item is not a board and shares
            ' the clicked node's parent. Every early exit here also skips setting the drag
            ' variables at the end.
            If m_colSelected.Count = 0 Then Exit Sub
            'Not allowed to drag boards or groups
            If IsBoard(m_colSelected.Item(1).Name) Then Exit Sub
            If nodDrag.Parent.Name <> m_colSelected.Item(1).Parent.Name Then Exit Sub
            If (keysModifier And Keys.Shift) Then
                'Select range
                If (keysModifier And Keys.Control) Then Exit Sub
                ' The range anchor is the last selected node, or the first collected item when
                ' there is none; clicking the anchor itself does nothing.
                nodCurr = m_nodLastSelectedItem
                If (Not nodCurr Is Nothing) Then
                    bDown = (nodCurr.Name = nodDrag.Name)
                Else
                    nodCurr = m_colSelected.Item(1)
                    bDown = (nodCurr.Name = nodDrag.Name)
                End If
                If bDown Then Exit Sub
                ' Siblings are treated as ordered by Text. The anchor is kept when the range grows
                ' away from the first selected item and deselected when it shrinks back toward it:
                ' with first B and anchor D, clicking F keeps D, while clicking C drops D.
                If Not ((nodDrag.Text < nodCurr.Text And Not (nodCurr.Text > m_colSelected.Item(1).Text)) Or (nodDrag.Text > nodCurr.Text And Not (nodCurr.Text < m_colSelected.Item(1).Text))) Then
                    SetNodeSelected(nodCurr, 0)
                End If
                If (nodDrag.Text > nodCurr.Text) Then
                    bDown = True
                    nodCurr = nodCurr.NextNode
                Else
                    bDown = False
                    nodCurr = nodCurr.PrevNode
                End If
                ' Walks from the anchor to the clicked node one sibling at a time, toggling each
                ' sibling except the first selected item, then selects the clicked node; with
                ' first B and anchor D, clicking F toggles E and selects F.
                Do Until (nodCurr.Name = nodDrag.Name)
                    If nodCurr.Name <> m_colSelected.Item(1).Name Then SetNodeSelected(nodCurr, 2)
                    If (bDown) Then
                        nodCurr = nodCurr.NextNode
                    Else
                        nodCurr = nodCurr.PrevNode
                    End If
                Loop
                SetNodeSelected(nodCurr)
            Else
                'Add one node
                SetNodeSelected(nodDrag, 2)
            End If
        End If
        'Set dragging variables
        m_oDragNode = nodDrag
        ' Set only when the dragged node's Name begins with A.
        m_bDraggingElderix = (Strings.Left(m_oDragNode.Name, 1) = "A")
        m_bDraggingBoard = (IsBoard(m_oDragNode.Name))
        m_bDroppingOnIPDevices = False
        Exit Sub
        'Err Handler
Err_Renamed:
        If (HandleException("AdjustSelection")) Then Resume
    End Sub
    Private Sub ChangeDeviceNameIfNeeded(ByRef nodDevice As TreeNode)
        ' The node's Text is a property passed ByRef, so VB writes the rewritten string back to
        ' the node.
        ChangeDeviceNameIfNeededAsString(nodDevice.Text, nodDevice.Parent.Text)
    End Sub
    ''' <summary>
    ''' Text containing STR_SL under a parent containing STR_T1 has its first STR_SL replaced by
    ''' OPX. Otherwise, text containing OPX under a parent containing STR_SL has its first OPX
    ''' replaced by STR_SL. At most one rewrite happens per call.
    ''' </summary>
    Private Sub ChangeDeviceNameIfNeededAsString(ByRef strText As String, ByVal strParentText As String)
        Dim intResult As Short
        intResult = InStr(strText, STR_SL)
        If intResult > 0 And InStr(strParentText, STR_T1) > 0 Then
            ' Keeps the text before and after the match, removing exactly Len(STR_SL) characters
            ' at the match position.
            strText = Strings.Left(strText, intResult - 1) _
            & "OPX" & Strings.Right(strText, Len(strText) - intResult - Len(STR_SL) + 1)
            Exit Sub
        End If
        intResult = InStr(strText, "OPX")
        If intResult > 0 And InStr(strParentText, STR_SL) > 0 Then
            strText = Strings.Left(strText, intResult - 1) _
            & STR_SL & Strings.Right(strText, Len(strText) - intResult - Len("OPX") + 1)
        End If
    End Sub
    ''' <summary>
    ''' Nodes match by Name, not by reference; two Nothings count as the same, while one Nothing
    ''' counts as different.
    ''' </summary>
    Private Function IsSameNode(ByVal nod1 As TreeNode, ByVal nod2 As TreeNode) As Boolean
        If (nod1 Is Nothing) Then
            If (nod2 Is Nothing) Then
                IsSameNode = True
            Else
                IsSameNode = False
            End If
        Else
            IsSameNode = (Not nod2 Is Nothing AndAlso nod1.Name = nod2.Name)
        End If
    End Function
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Ends the double-click window one interval after the timer is enabled, and disables itself so
    ''' it fires only once.
    ''' </summary>
    Private Sub tmrDoubleClick_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrDoubleClick.Tick
        bDoubleClick = False
        tmrDoubleClick.Enabled = False
    End Sub
#End Region
End Class
