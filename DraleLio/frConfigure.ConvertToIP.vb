' Converts a device node in the configuration trees into one or two IP device nodes, and tidies up
' after drag-and-drop between the trees. ConvertDeviceToIP asks the operator to confirm and reads
' Keysets records to warn about attached DSS units. It takes the IP name from
' GetIPTextFromDeviceText, adds the new nodes under m_nodIPDevices (or m_nodExcluded for a
' DPM/MDPM half), then removes or empties the source node. CleanupAfterDragDrop refreshes the IP
' channel count and clears the drag and selection fields. MoveNodesWithinIT5K pairs the children
' of two nodes for moving.
Imports Microsoft.Office.Interop.Access

Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form
    '
    'Converts the passed-in device to an IP device
    Private Function ConvertDeviceToIP(ByRef nodDevice As TreeNode) As Short
        ' Results: 0 means nothing was converted (not a device, unsupported port text, or too few
        ' free IP channels), -1 means the operator declined, and 1 means converted. Errors jump to
        ' the handler at the end.
        On Error GoTo ErrorHandler

        Dim strKey As String
        ' strKeyOrig and strMDPMString hold "ID" plus a numeric device id. They become the tree
        ' keys of the new nodes, and with the two-letter prefix dropped they are the ids used in
        ' the Keysets lookups.
        Dim strKeyOrig As String = ""
        Dim nImageIndex As Short
        Dim nFirstX As Short
        Dim nSecondX As Short
        Dim nodNew As TreeNode
        Dim rsDevice As Dao.Recordset
        Dim rsDevice2 As Dao.Recordset
        Dim strExcludedText As String
        Dim strTextLeftSide As String
        Dim strSpecialString As String
        Dim strMDPMString As String = ""
        Dim nMDPMPos As Short
        Dim nKeyset As Short
        Dim strDSSString As String
        Dim strDeviceDesc As String
        Dim strNumSingleLines As String

        ConvertDeviceToIP = 0

        '
        'If it's not really a device, exit
        '
        If Me.IsNone(nodDevice.Name) Then
            Exit Function
        End If

        ' For a multi-device port, the digits after the two-character name prefix index
        ' m_arrMultiDevicePorts: column 0 gives the first device's id and column 1 the second's,
        ' e.g. a name "XY3" reads row 3.
        If IsMultiDevicePort(nodDevice.Name) Then
            nKeyset = CShort(Microsoft.VisualBasic.Right(nodDevice.Name, Len(nodDevice.Name) - 2))
            strKeyOrig = "ID" & m_arrMultiDevicePorts(CInt(Microsoft.VisualBasic.Right(nodDevice.Name, Len(nodDevice.Name) - 2)), 0)
            strMDPMString = "ID" & m_arrMultiDevicePorts(CInt(Microsoft.VisualBasic.Right(nodDevice.Name, Len(nodDevice.Name) - 2)), 1)
            
            '
            'Warn the operator what's going to go on...
            '
            If InStr(nodDevice.Text, "MDPM") > 0 Then
                ' MDPM is tested before DPM because any text containing MDPM also contains DPM, so
                ' the reverse order would always show the DPM wording.
                If MsgBox(nodDevice.Text & ControlChars.NewLine & ControlChars.NewLine & _
                            "This Keyset will be converted to an IP Endpoint, and the associated MDPM device " & _
                            "will be permanently removed. Would you like to continue with this operation?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                            "Confirm IP Device Conversion") = MsgBoxResult.No Then
                    ConvertDeviceToIP = -1
                    Exit Function
                End If
            ElseIf InStr(nodDevice.Text, "DPM") > 0 Then
                If MsgBox(nodDevice.Text & ControlChars.NewLine & ControlChars.NewLine & _
                            "This Keyset will be converted to an IP Endpoint, and the associated DPM device " & _
                            "will be permanently removed. Would you like to continue with this operation?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                            "Confirm IP Device Conversion") = MsgBoxResult.No Then
                    ConvertDeviceToIP = -1
                    Exit Function
                End If
            ElseIf InStr(nodDevice.Text, "Dual Single") > 0 Then
                ' A dual pair becomes two IP nodes, so two free channels are needed; when the IP
                ' list would pass the maximum, the function quits with 0 without asking.
                If m_nodIPDevices.Nodes.Count + 2 > MetaDatabase.GetMaxIPVoiceChannels() Then
                    Exit Function
                ElseIf MsgBox(nodDevice.Text & ControlChars.NewLine & ControlChars.NewLine & _
                            "This Dual Single Line pair will be converted to two IP Single Line Adapters. This operation cannot be undone. Would you like to continue?", _
                            MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                            "Confirm IP Device Conversion") = MsgBoxResult.No Then
                    ConvertDeviceToIP = -1
                    Exit Function
                End If
            ElseIf InStr(nodDevice.Text, "Dual Keyset") > 0 Then
                If m_nodIPDevices.Nodes.Count + 2 > MetaDatabase.GetMaxIPVoiceChannels() Then
                    Exit Function
                ElseIf MsgBox(nodDevice.Text & ControlChars.NewLine & ControlChars.NewLine & _
                            "This Dual Keyset pair will be converted to two IP Endpoints. This operation cannot be undone. Would you like to continue?", _
                            MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                            "Confirm IP Device Conversion") = MsgBoxResult.No Then
                    ConvertDeviceToIP = -1
                    Exit Function
                End If
            ElseIf InStr(nodDevice.Text, STR_KEYSET) = 0 And _
                    InStr(nodDevice.Text, "Endpoint") = 0 And _
                    InStr(nodDevice.Text, "Telephone") = 0 Then
                ' A multi-device port whose text names no keyset, endpoint or telephone is left
                ' unconverted, returning 0.
                Exit Function
            End If
        Else
            ' For a single device the key is the node name with its first two characters replaced
            ' by "ID", e.g. "XY42" becomes "ID42".
            strKeyOrig = "ID" & Microsoft.VisualBasic.Right(nodDevice.Name, Len(nodDevice.Name) - 2)
        End If

        If InStr(nodDevice.Text, STR_KEYSET) > 0 Or InStr(nodDevice.Text, "Endpoint") > 0 Then
            ' Only keyset and endpoint records are read, to learn whether a DSS is attached
            ' (attached_device_type_id = 1) and warn before it is lost; single-line devices skip
            ' this check.
            rsDevice = m_dbSource.OpenRecordset("SELECT * FROM [Keysets] WHERE [device_id] = " & _
                CLng(Microsoft.VisualBasic.Right(strKeyOrig, Len(strKeyOrig) - 2)))

            ' InStr returns a position, so any nonzero value counts as True here.
            If InStr(nodDevice.Text, "Dual") Then
                rsDevice2 = m_dbSource.OpenRecordset("SELECT * FROM [Keysets] WHERE [device_id] = " & _
                        CLng(Microsoft.VisualBasic.Right(strMDPMString, Len(strMDPMString) - 2)))

                ' For a dual pair both records are checked: the wording uses "both"/"They" when
                ' each has a DSS and "one"/"It" when only one does.
                If rsDevice.Fields("attached_device_type_id").Value = 1 Or _
                        rsDevice2.Fields("attached_device_type_id").Value = 1 Then
                    If rsDevice.Fields("attached_device_type_id").Value = 1 And _
                            rsDevice2.Fields("attached_device_type_id").Value = 1 Then
                        strDSSString = "both"
                        strSpecialString = "They"
                    Else
                        strDSSString = "one"
                        strSpecialString = "It"
                    End If

                    If MsgBox(nodDevice.Text & ControlChars.NewLine & ControlChars.NewLine & _
                            "There is a DSS attached to " & strDSSString & " of these devices. " & _
                            strSpecialString & " will be permanently removed when these devices are converted to IP. " & _
                            "Would you like to continue with this operation?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                            "Confirm IP Device Conversion") = MsgBoxResult.No Then
                        ConvertDeviceToIP = -1
                        Exit Function
                    End If
                End If
            ElseIf rsDevice.Fields("attached_device_type_id").Value = 1 Then
                If MsgBox(nodDevice.Text & ControlChars.NewLine & ControlChars.NewLine & _
                        "There is a DSS attached to this device. It will be permanently removed when this device is converted to IP. " & _
                        "Would you like to continue with this operation?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                        "Confirm IP Device Conversion") = MsgBoxResult.No Then
                    ConvertDeviceToIP = -1
                    Exit Function
                End If
            End If
        End If

        ' From this point the result is 1, including when the error handler later leaves through
        ' ExitFunction.
        ConvertDeviceToIP = 1
        '
        'Save the old string for later
        '
        strExcludedText = nodDevice.Name
        '
        'Change the node this device is from.  We'll come back into the device and delete the actual
        'info out of it when we call MoveNodesWithinIT5K or MakeDeviceNone() below - we're just hiding it
        'so we don't get caught in a weird drag loop with these dropped-in devices
        '
        nodDevice.Name = (Microsoft.VisualBasic.Left(nodDevice.Name, 2)) & "Dummy"
        ' strKey is the IP name for the device and also selects its tree image.
        strKey = GetIPTextFromDeviceText(nodDevice.Text)
        nImageIndex = Me.GetDeviceImage(strKey)
        '
        'Add the node directly to the IP devices, based on how many Xs are in the IP description
        'For example, the single line device may say "Analog Station  x" and the Keyset may say
        'something like "CallaTor Keyset  x  x  x  x".
        '
        nFirstX = InStr(nodDevice.Text, "  x")
        ' The second search starts three characters past the first match, so it skips that "  x";
        ' e.g. "Analog Station  x" gives nFirstX = 15 and nSecondX = 0.
        nSecondX = InStr(nFirstX + Len("  ") + 1, nodDevice.Text, "  x")
        If nSecondX = 0 Then
            ' With one device, the new IP node keeps the original key and joins the IP name to the
            ' text from the first "  x" onward; for the example above Right takes 17 - 15 + 1 = 3
            ' characters, giving strKey & "  x".
            nodNew = m_nodIPDevices.Nodes.Add(strKeyOrig, strKey & (Microsoft.VisualBasic.Right(nodDevice.Text, Len(nodDevice.Text) - nFirstX + 1)), nImageIndex, nImageIndex)
            nodNew.Tag = Microsoft.VisualBasic.Left(nodDevice.Tag, 8) & Microsoft.VisualBasic.Right(nodDevice.Tag, Len(nodDevice.Tag) - 8)
        Else
            ' With two devices, the text from the first "  x" up to the second belongs to the
            ' first device, and everything from the second "  x" on belongs to the second.
            strNumSingleLines = Mid(nodDevice.Text, nFirstX, nSecondX - nFirstX)
            nodNew = m_nodIPDevices.Nodes.Add(strKeyOrig, strKey & strNumSingleLines, nImageIndex, nImageIndex)
            nMDPMPos = InStr(nodDevice.Text, "DPM")
            'Special case for MDPMs...
            If nMDPMPos > 0 Then
                '
                'Change this node to include just the info for the keyset on the DPM/MDPM
                '
                nodNew.Tag = nodDevice.Tag
                ' MDPM is searched for separately because the earlier DPM search also matches MDPM
                ' text.
                nMDPMPos = InStr(nodDevice.Text, "MDPM")
                If nMDPMPos > 0 Then
                    strDeviceDesc = "MDPM"
                Else
                    strDeviceDesc = "DPM"
                End If
                '
                'Needs to be excluded - add the node to the exclude pile
                '
                strTextLeftSide = Microsoft.VisualBasic.Right(nodDevice.Text, Len(nodDevice.Text) - nSecondX + 1)
                ' On a DPM/MDPM port only the first device becomes IP. The second goes under
                ' m_nodExcluded, keyed strMDPMString, with image index 9 and its tag equal to its
                ' text: the source tag's first 8 characters, ".02  ", the device type and the
                ' second device's text.
                nodNew = m_nodExcluded.Nodes.Add(strMDPMString, Microsoft.VisualBasic.Left(nodDevice.Tag, 8) & ".02  " & strDeviceDesc & strTextLeftSide, 9, 9)
                nodNew.Tag = nodNew.Text
            ElseIf InStr(nodDevice.Text, "Dual Single") > 0 Or InStr(nodDevice.Text, "Dual Keyset") > 0 Then
                ' The description starts at position 16, after an 8-character prefix, two spaces
                ' and "Dual ", and its length nFirstX - 14 makes it end at position nFirstX + 1;
                ' e.g. nFirstX = 30 takes 16 characters, positions 16 to 31.
                strDeviceDesc = (Microsoft.VisualBasic.Mid(nodDevice.Text, 8 + Len("  ") + Len("Dual ") + 1, Len(nodDevice.Text) - (Len(nodDevice.Text) - nFirstX) - 14))
                ' A dual pair becomes two IP nodes: the first, keyed strKeyOrig, gets a ".01" tag
                ' and the second, keyed strMDPMString, gets a ".02" tag. Both are built from the
                ' source tag's first 8 characters and the shared description.
                nodNew.Tag = Microsoft.VisualBasic.Left(nodDevice.Tag, 8) & ".01  " & strDeviceDesc & strNumSingleLines
                strTextLeftSide = Microsoft.VisualBasic.Right(nodDevice.Text, Len(nodDevice.Text) - nSecondX + 1)
                nodNew = m_nodIPDevices.Nodes.Add(strMDPMString, strKey & strTextLeftSide, nImageIndex, nImageIndex)
                nodNew.Tag = Microsoft.VisualBasic.Left(nodDevice.Tag, 8) & ".02  " & strDeviceDesc & strTextLeftSide
            Else
                ' Text with two "  x" groups but neither DPM nor Dual wording is not a supported
                ' shape and is passed to HandleFatalError.
                HandleFatalError("(ConvertDeviceToIP) Tried to convert invalid device type to IP: " & nodDevice.Text & ".")
            End If
        End If

        ' A node dragged from the Elderix tree is removed outright. An IT5K node stays in place and
        ' is emptied instead.
        If m_bDraggingElderix = True Then
            nodDevice.Parent.Nodes.RemoveAt(nodDevice.Index)
        Else
            MakeDeviceNone(nodDevice)
        End If

ExitFunction:
        Exit Function
ErrorHandler:
        ' When HandleException returns True, Resume reruns the statement that raised the error;
        ' otherwise the function leaves through ExitFunction with whatever result was last set.
        If HandleException("ConvertDeviceToIP") Then
            Resume
        End If
        Resume ExitFunction
    End Function
    '
    'Loops through the passed string converting the strings to the correct
    'IP versions of those strings.
    '
    Private Function GetIPTextFromDeviceText(ByRef strText As String) As String
        Dim nResult As Short

        ' Keysets, digital devices and IP phones map to an endpoint name chosen by target version.
        ' The version tests compare strings character by character, so "30" is below "31", and
        ' "24" through "30" get the CallaTor name.
        If InStr(strText, STR_KEYSET) > 0 Or InStr(strText, STR_DIGITAL) > 0 Or _
                InStr(strText, "IP Phone") > 0 Then
            If m_strTgtVersion >= "31" Then
                GetIPTextFromDeviceText = "86xx"
            ElseIf m_strTgtVersion >= "24" Then
                GetIPTextFromDeviceText = "CallaTor IP Endpoint"
            Else
                GetIPTextFromDeviceText = "IP Endpoint"
            End If
        ElseIf InStr(strText, STR_SL) > 0 Then
            ' The CallaTor single-line name is used only from "24" up to, but not including, "31".
            If m_strTgtVersion >= "24" And m_strTgtVersion < "31" Then
                GetIPTextFromDeviceText = "CallaTor IP Single Line Adapter"
            Else
                GetIPTextFromDeviceText = "IP Single Line Adapter"
            End If
        Else
            ' Any other device keeps its own text cut before the first "  x", e.g. "ABC  x" gives
            ' "ABC"; text without "  x" is returned unchanged.
            nResult = InStr(strText, "  x")
            If (nResult > 0) Then
                GetIPTextFromDeviceText = Microsoft.VisualBasic.Left(strText, nResult - 1)
            Else
                GetIPTextFromDeviceText = strText
            End If
        End If
    End Function
    ''' <summary>
    ''' Only one of the three branches below runs: a pending IT5K drop target first, then an Elderix
    ''' drop target, then a clicked node, which is selected again.
    ''' </summary>
    Private Sub CleanupAfterDragDrop()
        ' The header shows current against maximum IP channels, e.g. "IP Devices (5 of 8)", so it
        ' must be rebuilt after conversions add nodes.
        m_nodIPDevices.Text = "IP Devices (" & m_nodIPDevices.Nodes.Count & " of " & MetaDatabase.GetMaxIPVoiceChannels() & ")"

        CleanupExcludedDevices()

        'Make sure no other nodes are selected
        tvIT5K.SelectedNode = Nothing
        tvElderix.SelectedNode = Nothing

        If m_nodDestinationIT5K IsNot Nothing Then
            ClearSelectedNodes()

            ' Default colours are restored on the drop target, and on its parent as well when that
            ' parent is a T1/E1 module or port.
            m_nodDestinationIT5K.BackColor = Color.FromKnownColor(KnownColor.Window)
            m_nodDestinationIT5K.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            If IsT1E1ModuleOrPort(m_nodDestinationIT5K.Parent.Text) Then
                m_nodDestinationIT5K.Parent.BackColor = Color.FromKnownColor(KnownColor.Window)
                m_nodDestinationIT5K.Parent.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            End If

            ' The drag check is run again for the target so its state reflects the drop just made.
            CanIT5KNodeBeDragged(m_nodDestinationIT5K)

            m_nodDestinationIT5K = Nothing
        ElseIf m_nodDestinationElderix IsNot Nothing Then
            ClearSelectedNodes()

            CanElderixNodeBeDragged(m_nodDestinationElderix)

            m_nodDestinationElderix = Nothing
        ElseIf m_oClickedSelectedNode IsNot Nothing Then
            ClearSelectedNodes()
            SetNodeSelected(m_oClickedSelectedNode, 1)
        End If

        ' These three fields are cleared on every path, so the next mouse action starts with no
        ' drag in progress.
        m_oClickedSelectedNode = Nothing
        m_oDragNode = Nothing
        m_bInDrag = False
    End Sub
    ''' <summary>
    ''' Children are paired in order (first with first, second with second) and each pair goes to
    ''' MoveNodeWithinIT5K. Surplus children on either side go to MoveExtraNodeWithinIT5K with the
    ''' other parent; e.g. 4 drag and 2 drop children give 2 paired moves, then 2 extras to the drop
    ''' node.
    ''' </summary>
    Private Sub MoveNodesWithinIT5K(ByRef nodDragNode As Object, ByRef nodDropNode As Object)
        Dim nodDrag As Object
        Dim nodDrop As Object
        Dim nodNextNode As Object

        nodDrag = Nothing
        nodDrop = Nothing
        nodNextNode = Nothing
        ' The parameters are Object, so Nodes, FirstNode and NextNode are resolved at run time; a
        ' parent with no children leaves its cursor Nothing, which skips the paired loop.
        If nodDragNode.Nodes.Count > 0 Then nodDrag = nodDragNode.FirstNode
        If nodDropNode.Nodes.Count > 0 Then nodDrop = nodDropNode.FirstNode

        While (Not (nodDrag Is Nothing) And Not (nodDrop Is Nothing))
            MoveNodeWithinIT5K(nodDrag, nodDrop, True)
            nodDrag = nodDrag.NextNode
            nodDrop = nodDrop.NextNode
        End While

        'Now handle the extra ones...
        While (Not (nodDrag Is Nothing))
            ' The next sibling is read before the call, so the walk does not depend on where the
            ' extra node ends up.
            nodNextNode = nodDrag.NextNode
            MoveExtraNodeWithinIT5K(nodDrag, nodDropNode)
            nodDrag = nodNextNode
        End While

        While (Not (nodDrop Is Nothing))
            nodNextNode = nodDrop.NextNode
            MoveExtraNodeWithinIT5K(nodDrop, nodDragNode)
            nodDrop = nodNextNode
        End While
    End Sub
End Class
