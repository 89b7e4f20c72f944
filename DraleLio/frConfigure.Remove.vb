' Moves configuration tree entries out of the main device tree and into the excluded tree, and
' builds display names for devices and shared ports from numeric type codes. RemoveBoardFromIT5K
' and RemovePortFromIT5K copy the board or port under m_nodExcluded, then pass each
' non-placeholder child to RemoveDeviceFromIT5K, which files the device under a key in tvExcluded.
' Finally they reset the original node to an empty slot or port. Each remover has a local handler
' that asks HandleException whether to retry the failing line or skip it. AnyDevicesOnNode
' recurses through port nodes to report whether anything real is attached.
Option Strict Off
Option Explicit On
Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Walks the direct children and stops at the first real device. Placeholder nodes are skipped,
    ''' and port nodes are searched recursively, so a port holding only placeholders counts as
    ''' empty. A node with no children returns False.
    ''' </summary>
    Private Function AnyDevicesOnNode(ByRef nodNode As Object) As Boolean

        Dim blnHasDevices As Boolean
        Dim nodChild As Object

        blnHasDevices = False

        If nodNode.Nodes.Count > 0 Then
            nodChild = nodNode.FirstNode
            Do Until nodChild Is Nothing
                If IsNone(nodChild.Name) Then
                    'Blank
                Else
                    If IsPort(nodChild.Name) Then
                        'Recurse for all ports
                        If AnyDevicesOnNode(nodChild) Then
                            blnHasDevices = True
                            Exit Do
                        End If
                    Else
                        blnHasDevices = True
                        Exit Do
                    End If
                End If

                nodChild = nodChild.NextNode
            Loop
        End If

        AnyDevicesOnNode = blnHasDevices

    End Function

    ''' <summary>
    ''' Gives a text width for a slot number: slots 3 and below, and slot 15, give 6; slots 10 and
    ''' 11 give 0; all others give 13. For example, slot 5 gives 13.
    ''' </summary>
    Private Function GetBayTextLength(ByRef nSlot As Short) As Short

        If nSlot <= 3 Or nSlot = 15 Then
            GetBayTextLength = 6
        ElseIf nSlot = 10 Or nSlot = 11 Then
            GetBayTextLength = 0
        Else
            GetBayTextLength = 13
        End If

    End Function

    ''' <summary>
    ''' Names a port shared by two circuit types, keyed first by nFirstCircuit. Any pair that is not
    ''' listed keeps the "&lt;???&gt;" text.
    ''' </summary>
    Private Function GetMultiDevicePortName(ByRef nFirstCircuit As Short, ByRef nSecondCircuit As Short, ByRef strBoardText As String) As String

        Dim strPortName As String

        strPortName = "<???>"

        Select Case nFirstCircuit

            ' For this first type the name also depends on the second type. For example, 119 with
            ' 120 on a board whose text contains "Analog" gives "Keyset/DPM".
            Case 119

                Select Case nSecondCircuit

                    Case 120
                        If InStr(strBoardText, "Analog") Then
                            strPortName = "Keyset/DPM"
                        Else
                            strPortName = "Keyset/MDPM"
                        End If

                    Case 136
                        strPortName = "Keyset/System Serial"

                    Case 119
                        strPortName = "Dual Keysets"

                End Select


            Case 120

                Select Case nSecondCircuit

                    Case 125

                        strPortName = STR_SL & "/" & STR_DID

                    Case 120

                        strPortName = "Dual Single Lines"

                End Select

            ' For first types 125, 578 and 126 the second type is not checked.
            Case 125

                strPortName = "Dual DID"

            Case 578

                strPortName = "Station/Station"

            Case 126

                strPortName = "Trunk/Trunk"

        End Select

        GetMultiDevicePortName = strPortName

    End Function

    ''' <summary>
    ''' Maps a device type code to display text, using the key's first letter, the board text or
    ''' m_strTgtVersion where a code has variants. An unknown code returns text that includes the
    ''' number, so the result is never empty.
    ''' </summary>
    Function GetDeviceName(ByRef nDeviceType As Short, ByRef strKey As String, ByRef strBoard As String) As String

        Select Case nDeviceType

            Case 119

                ' A key starting with "I" selects the digital endpoint text held in
                ' m_strTgtVersion's companion field m_strDigitalEndpointText instead of the keyset
                ' name.
                If Microsoft.VisualBasic.Left(strKey, 1) = "I" Then
                    GetDeviceName = m_strDigitalEndpointText
                Else
                    GetDeviceName = STR_KEYSET
                End If

            Case 120

                ' The same type is shown as "OPX" when the board text names a T1 card or module.
                If InStr(strBoard, "T1 Card") > 0 Or InStr(strBoard, "T1 Module") > 0 Then
                    GetDeviceName = "OPX"
                Else
                    GetDeviceName = STR_SL
                End If

            Case 125

                GetDeviceName = STR_DID

            Case 136

                GetDeviceName = "System Serial Port"

            Case 123

                If InStr(strBoard, STR_DIGITAL) > 0 Then
                    GetDeviceName = "Single-Port LSA"
                Else
                    GetDeviceName = STR_LOOP
                End If

            Case 124

                GetDeviceName = "Ground Start"

            Case 126

                GetDeviceName = "B-Channel Trunk"

            Case 127

                GetDeviceName = "E&M"

            Case 128

                GetDeviceName = "MFC"

            Case 578

                GetDeviceName = "B-Channel Station"

            Case 741

                If Microsoft.VisualBasic.Left(strKey, 1) = "I" Then
                    ' m_strTgtVersion is compared as text, character by character, and not as a
                    ' number. For example, "30" is at least "24" but less than "31", so it gets
                    ' the middle name.
                    If m_strTgtVersion >= "31" Then
                        GetDeviceName = "86xx"
                    ElseIf m_strTgtVersion >= "24" Then
                        GetDeviceName = "CallaTor IP Endpoint"
                    Else
                        GetDeviceName = "IP Endpoint"
                    End If
                Else
                    GetDeviceName = "IP Phone"
                End If

            Case 742

                ' The CallaTor name applies only from "24" up to, but not including, "31".
                If m_strTgtVersion >= "24" And m_strTgtVersion < "31" Then
                    GetDeviceName = "CallaTor IP Single Line Adapter"
                Else
                    GetDeviceName = "IP Single Line Adapter"
                End If

            Case 890

                If m_strTgtVersion >= "24" And m_strTgtVersion < "31" Then
                    GetDeviceName = "CallaTor IP Softphone"
                Else
                    GetDeviceName = "IP Softphone"
                End If

            Case 780

                GetDeviceName = "MGCP Gateway and Endpoint"

            Case 781

                GetDeviceName = "MGCP Endpoint"

            Case 802

                GetDeviceName = "SIP Trunk"

            Case 746

                GetDeviceName = "Network Group"

            Case 138

                GetDeviceName = "Page Port"

            Case 721

                GetDeviceName = "Modem"

            Case 722

                GetDeviceName = "IP Port"

            Case 695

                GetDeviceName = "IP Connection"

            Case 653

                GetDeviceName = "Executone DSS"

            Case Else

                GetDeviceName = "Unexpected Device Type: " & CStr(nDeviceType)

        End Select

    End Function

    ''' <summary>
    ''' strNodeKey is taken ByVal, so replacing it here affects only this call. The copy takes the
    ''' device's Tag as its text and keeps its image.
    ''' </summary>
    Private Sub RemoveDeviceFromIT5K(ByRef nodDevice As System.Windows.Forms.TreeNode, Optional ByVal strNodeKey As String = "", Optional ByRef strElderixSlot As String = "")

        'Remove devices from tvIT5K treeview and place in

        Dim nodNewNode As System.Windows.Forms.TreeNode
        Dim strKey As String

        On Error GoTo RemoveDeviceFromIT5K_Error

        ' A device whose tag does not start with the slot goes under the root excluded node. The
        ' caller's key is kept for its other devices.
        If strNodeKey = "" Or (strElderixSlot <> "" And Microsoft.VisualBasic.Left(CStr(nodDevice.Tag), 2) <> strElderixSlot) Then
            strNodeKey = KEY_EXCLUDED
        End If

        ' Replaces the first character of the device key with "A". For example, "X0305" becomes
        ' "A0305".
        strKey = "A" & Microsoft.VisualBasic.Right(nodDevice.Name, Len(nodDevice.Name) - 1)

        ' Find searches the whole tvExcluded tree, and the first match is used. A missing key
        ' raises an error that goes to the handler below.
        nodNewNode = tvExcluded.Nodes.Find(strNodeKey, True)(0).Nodes.Add(strKey, CStr(nodDevice.Tag), nodDevice.ImageIndex, nodDevice.ImageIndex)

        nodNewNode.Tag = nodNewNode.Text

        ' Devices under the IP devices node are deleted outright. Devices anywhere else are turned
        ' into placeholders by MakeDeviceNone, so the slot stays in the tree.
        If nodDevice.Parent.Name = KEY_IP_DEVICES Then
            nodDevice.Parent.Nodes.RemoveAt(nodDevice.Index)
        Else
            MakeDeviceNone(nodDevice)
        End If

        Exit Sub

RemoveDeviceFromIT5K_Error:

        ' When HandleException returns True, Resume runs the failing line again; otherwise Resume
        ' Next goes on after it.
        If HandleException("RemoveDeviceFromIT5K") Then
            Resume
        Else
            Resume Next
        End If

    End Sub

    ''' <summary>
    ''' Copies nodNode and its direct children under the tvExcluded node keyed strParentKey, then
    ''' deletes the original. Grandchildren are not copied.
    ''' </summary>
    Private Sub RemoveNodeFromElderix(ByRef nodNode As Object, ByRef strParentKey As String)

        On Error GoTo RemoveNodeFromElderix_Error

        Dim nodParent As System.Windows.Forms.TreeNode

        Dim strName As String
        Dim strNodeName As String
        Dim nodNewNode As System.Windows.Forms.TreeNode
        Dim nodChild As Object
        Dim nodNewChild As System.Windows.Forms.TreeNode

        ' The parent is captured first because it is needed after the children are gone, to delete
        ' nodNode itself.
        nodParent = nodNode.Parent

        'Temporarily rename so that the new node may use the original name
        strName = nodNode.Name
        nodNode.Name = Microsoft.VisualBasic.Left(nodNode.Name, 2) & "Dummy"

        ' Errors in the copy and tag lines below are skipped instead of going to the handler.
        On Error Resume Next

        nodNewNode = tvExcluded.Nodes.Find(strParentKey, True)(0).Nodes.Add(strName, nodNode.Tag, nodNode.ImageIndex)

        nodNewNode.Tag = nodNode.Tag


        On Error GoTo RemoveNodeFromElderix_Error


        'if the node has children then process the children.
        Do While nodNode.Nodes.Count > 0

            nodChild = nodNode.FirstNode
            strNodeName = nodChild.Name

            'Temporarily rename so that the new node may use the original name
            nodChild.Name = Microsoft.VisualBasic.Left(nodChild.Name, 2) & "DummyC"

            nodNewChild = tvExcluded.Nodes.Find(strName, True)(0).Nodes.Add(strNodeName, nodChild.Tag, nodChild.ImageIndex, nodChild.ImageIndex)

            nodNewChild.Tag = nodChild.Tag

            nodNode.Nodes.RemoveAt(nodChild.index)

            nodChild = Nothing

        Loop

        ' The original node is never given its saved name back, because it is deleted here.
        nodParent.Nodes.RemoveAt(nodNode.index)

        Exit Sub

RemoveNodeFromElderix_Error:

        If HandleException("RemoveNodeFromElderix") Then
            Resume
        Else
            Resume Next
        End If


    End Sub

    ''' <summary>
    ''' Copies an assigned port under m_nodExcluded and files its devices beneath that copy. It then
    ''' empties the port and resets it to a "None" entry.
    ''' </summary>
    Private Sub RemovePortFromIT5K(ByRef nodPort As System.Windows.Forms.TreeNode)

        Dim nodPreviousPort As System.Windows.Forms.TreeNode
        Dim nodNextPort As System.Windows.Forms.TreeNode
        Dim nodNewNode As System.Windows.Forms.TreeNode
        Dim sPortKey As String
        Dim sSlot As String

        On Error GoTo RemovePortFromIT5K_Error

        If nodPort.Tag <> "" Then
            ' Swaps the first two characters of the key for "AB". For example, "XY0304" becomes
            ' "AB0304".
            sPortKey = "AB" & Microsoft.VisualBasic.Right(nodPort.Name, Len(nodPort.Name) - 2)
            ' With error handling switched off, an error from this Add goes to the caller and not
            ' to the local handler.
            On Error GoTo 0

            nodNewNode = m_nodExcluded.Nodes.Add(sPortKey, CStr(nodPort.Tag), 5, 5)

            nodNewNode.Tag = nodNewNode.Text
            On Error GoTo RemovePortFromIT5K_Error

            ' The first two characters of the tag form the slot. RemoveDeviceFromIT5K uses it to
            ' send devices from another slot to the root excluded node.
            sSlot = Microsoft.VisualBasic.Left(CStr(nodPort.Tag), 2)
        Else 'unassigned boards
            ' With an empty key, RemoveDeviceFromIT5K files every device under KEY_EXCLUDED.
            sPortKey = ""
            sSlot = ""
        End If
        If nodPort.Nodes.Count > 0 Then
            nodNextPort = nodPort.FirstNode

            Do Until nodNextPort Is Nothing
                ' Despite its name, nodPreviousPort holds the next sibling. It is saved before the
                ' current child is removed, so the walk can go on.
                nodPreviousPort = nodNextPort.NextNode

                If Not IsNone(nodNextPort.Name) Then
                    RemoveDeviceFromIT5K(nodNextPort, sPortKey, sSlot)
                End If

                ' Every child is removed from the port, placeholders included.
                nodPort.Nodes.RemoveAt(nodNextPort.Index)
                nodNextPort = nodPreviousPort

            Loop

        End If

        ' Builds the new key from five characters of the text, starting at the fourth. For
        ' example, "abcdefghij" gives "NPdefgh".
        nodPort.Name = "NP" & Mid(nodPort.Text, 4, 5)

        nodPort.Text = Microsoft.VisualBasic.Left(nodPort.Text, 8) & "  None"
        nodPort.Tag = ""
        nodPort.ImageIndex = 29
        nodPort.SelectedImageIndex = 29

        Exit Sub

RemovePortFromIT5K_Error:

        If HandleException("RemovePortFromIT5K") Then
            Resume
        Else
            Resume Next
        End If


    End Sub

    ''' <summary>
    ''' Copies an assigned board under m_nodExcluded and files each non-placeholder child through
    ''' RemoveDeviceFromIT5K. A board whose text lacks STR_PORTS also loses its children and is
    ''' reset to an uninstalled slot.
    ''' </summary>
    Private Sub RemoveBoardFromIT5K(ByRef nodBoard As System.Windows.Forms.TreeNode)

        Dim nodPort As System.Windows.Forms.TreeNode
        Dim nodNextPort As System.Windows.Forms.TreeNode
        Dim nodNewNode As System.Windows.Forms.TreeNode
        Dim nSlot As Short
        Dim sBoardKey As String
        Dim sSlot As String
        Dim bHasPorts As Boolean

        On Error GoTo RemoveBoardFromIT5K_Error

        If nodBoard.Tag <> "" Then
            sBoardKey = "A" & Microsoft.VisualBasic.Right(nodBoard.Name, Len(nodBoard.Name) - 1)
            On Error GoTo 0

            nodNewNode = m_nodExcluded.Nodes.Add(sBoardKey, CStr(nodBoard.Tag), 5, 5)

            nodNewNode.Tag = nodNewNode.Text
            On Error GoTo RemoveBoardFromIT5K_Error

            sSlot = Microsoft.VisualBasic.Left(CStr(nodBoard.Tag), 2)
        Else
            sBoardKey = ""
            sSlot = ""
        End If

        ' Boards whose text includes STR_PORTS keep their child nodes and their own entry. Their
        ' children are only made into placeholders, or deleted when under the IP devices node.
        If InStr(nodBoard.Text, STR_PORTS) > 0 Then
            bHasPorts = True
        Else
            bHasPorts = False
        End If

        If nodBoard.Nodes.Count > 0 Then
            nodPort = nodBoard.FirstNode

            Do Until nodPort Is Nothing

                ' The next sibling is saved first, because RemoveDeviceFromIT5K or the RemoveAt
                ' below may take the current node out of the list.
                nodNextPort = nodPort.NextNode

                If Not IsNone(nodPort.Name) Then
                    RemoveDeviceFromIT5K(nodPort, sBoardKey, sSlot)
                End If

                If Not bHasPorts Then nodBoard.Nodes.RemoveAt(nodPort.Index)

                nodPort = nodNextPort
            Loop
        End If

        ' The slot is read from the board text before that text is replaced below.
        nSlot = CShort(GetSlotFromText(nodBoard.Text))

        ' Removing this module type also lowers the count kept by DecrementSLM4Modules.
        If InStr(nodBoard.Text, "Single Line Module - 4") > 0 Then
            DecrementSLM4Modules()
        End If

        If Not bHasPorts Then
            ' The slot is padded to two digits. For example, slot 7 gives the key "NB07".
            nodBoard.Name = "NB" & Format(nSlot, "00")
            nodBoard.Text = GetSlotTextFromSlot(nSlot) & STR_UNINSTALLED
            nodBoard.Tag = ""
            nodBoard.ImageIndex = 0
            nodBoard.SelectedImageIndex = 0
        End If

        Exit Sub

RemoveBoardFromIT5K_Error:

        If HandleException("RemoveBoardFromIT5K") Then
            Resume
        Else
            Resume Next
        End If

    End Sub


End Class
