' Moves and swaps nodes in the tvIT5K tree while keeping each node's address key (Name) and
' display text in step with its new place. MoveExtraNodeWithinIT5K rebuilds a dragged node and its
' whole subtree under a drop node, then deletes the original. MoveNodeWithinIT5K swaps two
' existing nodes in place. Both route errors to HandleException, which chooses between retrying
' the failing line and leaving the procedure.
Imports DraleLio.modGlobal

Partial Friend Class frConfigure
    Inherits System.Windows.Forms.Form



    Private Sub MoveExtraNodeWithinIT5K(ByRef nodDragChild As Object, ByRef nodDropNode As Object)

        On Error GoTo PROC_ERR

        Dim strText As String
        Dim tempNode As Object ' used as a temp node
        Dim nodNodes As Object
        Dim nodNextNode As Object
        Dim strDragChildsAddress As String

        ' The original Name is kept as the address for the new copy. The old node then gets a
        ' placeholder name so it can't be confused with the copy that will carry its address.
        strDragChildsAddress = nodDragChild.Name
        nodDragChild.Name = Strings.Left(nodDragChild.Name, 2) & "Dummy"

        If IsLSOrSLPorts(nodDropNode.Text) Then

            ' Right(text, Len - 6) drops the first six characters. For example, a ten-character
            ' text keeps its last four.
            strText = Strings.Right(nodDragChild.Text, Len(nodDragChild.Text) - 7 + 1)

            'If it is none, need to MODIFY the address on the drop node
            If IsNone(strDragChildsAddress) Then
                ' A "none" address gets a new one: its first two characters, the drop slot padded
                ' to two digits (slot 3 gives "03"), and the first two characters of the new text.
                strDragChildsAddress = Strings.Left(strDragChildsAddress, 2) & Format(CShort(GetSlotFromText(nodDropNode.Text)), "00") & Strings.Left(strText, 2)
            End If

        ElseIf IsPort(nodDragChild.Parent.Name) Then

            ' The first eight characters of the drop node's text replace the first eight
            ' characters of the dragged text.
            strText = Strings.Left(nodDropNode.Text, 8) & Strings.Right(nodDragChild.Text, Len(nodDragChild.Text) - 7 - 1)

            'If it is none, need to MODIFY the address on the drop node
            If IsNone(strDragChildsAddress) Then
                ' Mid takes eight characters starting at the fourth character of the new text.
                strDragChildsAddress = Strings.Left(strDragChildsAddress, 2) & Mid(strText, 4, 8)
            End If

        ElseIf IsT1E1ModuleOrPort(nodDragChild.Parent.Text) Then

            strText = m_strLocalNodeNumber & Format(CShort(GetSlotFromText(nodDropNode.Text)), "00") & "." & Strings.Right(nodDragChild.Text, Len(nodDragChild.Text) - 7 + 1)

            'If it is none, need to MODIFY the address on the drop node
            If IsNone(strDragChildsAddress) Then
                strDragChildsAddress = Strings.Left(strDragChildsAddress, 2) & Mid(strText, 4, 8)
            End If

        Else
            strText = m_strLocalNodeNumber & Format(CShort(GetSlotFromText(nodDropNode.Text)), "00") & "." & Strings.Right(nodDragChild.Text, Len(nodDragChild.Text) - 7 + 1)

            'If it is none, need to MODIFY the address on the drop node
            If IsNone(strDragChildsAddress) Then
                ' Only five characters are taken here, while the port branches take eight.
                strDragChildsAddress = Strings.Left(strDragChildsAddress, 2) & Mid(strText, 4, 5)
            End If

        End If

        ' The drop node is looked up again by Name across the whole tree. The copy takes the
        ' address as its key and one ImageIndex for both its normal and selected image.
        tempNode = tvIT5K.Nodes.Find(nodDropNode.Name, True)(0).Nodes.Add(strDragChildsAddress, strText, nodDragChild.ImageIndex, nodDragChild.ImageIndex)
        tempNode.Tag = nodDragChild.Tag

        If nodDragChild.Nodes.Count > 0 Then
            nodNodes = nodDragChild.FirstNode
            Do
                ' NextNode is read before recursing because the recursive call removes nodNodes
                ' from this parent.
                nodNextNode = nodNodes.NextNode
                MoveExtraNodeWithinIT5K(nodNodes, tempNode)
                nodNodes = nodNextNode
            Loop While nodNodes IsNot Nothing
        End If

        ' The original is removed only after all its children have been copied under tempNode.
        nodDragChild.Parent.Nodes.RemoveAt(nodDragChild.index)

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' A true result retries the failing statement; otherwise the procedure exits.
        If HandleException("MoveExtraNodeWithinIT5K") Then Resume
        Resume PROC_EXIT

    End Sub

    Private Sub MoveNodeWithinIT5K(ByRef nodDrag As Object, ByRef nodDrop As Object, Optional ByRef bSwappingBoards As Boolean = False)

        On Error GoTo PROC_ERR

        Dim nDropSpaceParam As Short
        Dim nDragSpaceParam As Short
        Dim strDragNodeText As String
        Dim strDropNodeText As String
        Dim nImageIndex As Short
        Dim strDragName As String
        Dim strDropName As String
        Dim strTag As String
        Dim bExpanded As Boolean

        ' Children are handled by MoveNodesWithinIT5K first. After that, the two nodes trade their
        ' expanded or collapsed state.
        If nodDrag.Nodes.Count > 0 Or nodDrop.Nodes.Count > 0 Then
            MoveNodesWithinIT5K(nodDrag, nodDrop)

            bExpanded = nodDrag.IsExpanded

            If nodDrop.IsExpanded Then
                nodDrag.Expand()
            Else
                nodDrag.Collapse()
            End If

            If bExpanded Then
                nodDrop.Expand()
            Else
                nodDrop.Collapse()
            End If
        End If

        nDragSpaceParam = GetHardwareAddressChars(nodDrag.Text)
        nDropSpaceParam = GetHardwareAddressChars(nodDrop.Text)

        strDragNodeText = nodDrag.Text
        strDropNodeText = nodDrop.Text

        ' Each node keeps its own prefix of GetHardwareAddressChars characters and takes the
        ' other's remainder. With prefixes of 3, "AB.x" and "CD.y" become "AB.y" and "CD.x".
        If nDragSpaceParam = 2 Or nDropSpaceParam = 2 Or nDragSpaceParam = nDropSpaceParam Then
            nodDrop.Text = Strings.Left(strDropNodeText, nDropSpaceParam) & Strings.Right(strDragNodeText, Len(strDragNodeText) - nDragSpaceParam)
            nodDrag.Text = Strings.Left(strDragNodeText, nDragSpaceParam) & Strings.Right(strDropNodeText, Len(strDropNodeText) - nDropSpaceParam)

        Else
            If bSwappingBoards Then
                ' In a board swap with unequal prefixes, both nodes keep exactly their first six
                ' characters.
                nodDrop.Text = Strings.Left(strDropNodeText, 6) & Strings.Right(strDragNodeText, Len(strDragNodeText) - 7 + 1)
                nodDrag.Text = Strings.Left(strDragNodeText, 6) & Strings.Right(strDropNodeText, Len(strDropNodeText) - 7 + 1)

            Else
                nodDrop.Text = Strings.Left(strDropNodeText, nDropSpaceParam) & Strings.Right(strDragNodeText, Len(strDragNodeText) - nDragSpaceParam)
                nodDrag.Text = Strings.Left(strDragNodeText, nDragSpaceParam) & Strings.Right(strDropNodeText, Len(strDropNodeText) - nDropSpaceParam)

            End If
        End If

        strDragName = nodDrag.Name
        strDropName = nodDrop.Name

        ' The original names are already saved, so the drop node can hold a placeholder until the
        ' names are reassigned below.
        nodDrop.Name = Strings.Left(nodDrop.Name, 2) & "Dummy1"

        ' strDragNodeText is reused as the temporary holder for the Tag swap.
        strDragNodeText = nodDrag.Tag
        nodDrag.Tag = nodDrop.Tag
        nodDrop.Tag = strDragNodeText

        nImageIndex = nodDrag.ImageIndex
        nodDrag.ImageIndex = nodDrop.ImageIndex
        nodDrag.SelectedImageIndex = nodDrop.ImageIndex
        nodDrop.ImageIndex = nImageIndex
        nodDrop.SelectedImageIndex = nImageIndex

        ' Each node takes the other's old name, so addresses stay with tree positions while text,
        ' tag and image move. A "none" name is applied through MakeDeviceNone instead.
        If IsNone(strDropName) Then
            MakeDeviceNone(nodDrag)
        Else
            nodDrag.Name = strDropName
        End If

        If IsNone(strDragName) Then
            MakeDeviceNone(nodDrop)
        Else
            nodDrop.Name = strDragName
        End If

        ' Board swaps skip the device-name adjustment.
        If (Not bSwappingBoards) Then
            ChangeDeviceNameIfNeeded(nodDrag)
            ChangeDeviceNameIfNeeded(nodDrop)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        If HandleException("MoveNodeWithinIT5K") Then Resume
        Resume PROC_EXIT

    End Sub

End Class
