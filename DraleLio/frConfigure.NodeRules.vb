Partial Friend Class frConfigure
    Inherits System.Windows.Forms.Form

    '****************************************************************************
    'Subroutine: PopulateBoard()
    'Purpose   : Populates given board node based on slot number
    '            If T1/E1/PRI card, populates to create ports and stations.
    'Inputs    : nodBoard
    '            Reference to board node for which device nodes are to be added.
    '            nSlot
    '            Board slot
    '****************************************************************************
    Private Sub PopulateBoard(ByRef nodBoard As TreeNode, ByRef nSlot As Short)
        On Error GoTo PROC_ERR

        Dim nNumPorts As Short
        Dim nNumDevices As Short
        Dim nPort As Short
        Dim nDevice As Short
        Dim strPrefix As String
        Dim strDevice As String

        ' A count of zero or less adds no children.
        nNumPorts = GetMaxPortsPerBoard(nodBoard.Text, nSlot)
        nNumDevices = GetMaxChildrenPerPort(nodBoard.Text)

        ' Slots 10 and 11 show no prefix. With node number 1 and slot 4 the prefix is 104., so
        ' port 7 reads 104.07  None.
        Select Case nSlot
            Case 10, 11
                strPrefix = ""
            Case Else
                strPrefix = m_strLocalNodeNumber & Format$(nSlot, "00") & "."
        End Select

        ' The spaces around each token make it match whole words only, so a board reading
        ' T1/E1/PRI skips this branch and gets one P child per port below.
        If InStr(nodBoard.Text, " T1 ") > 0 Or InStr(nodBoard.Text, " E1 ") > 0 _
            Or InStr(nodBoard.Text, " T1/PRI ") > 0 _
            Or InStr(nodBoard.Text, " E1/PRI ") > 0 Then
            ' We are dealing with a T1E1 in the IT5K
            For nPort = 1 To nNumPorts
                For nDevice = 1 To nNumDevices
                    ' The key starts with N so IsNone treats the slot as empty, and D makes
                    ' IsDevice accept it. For slot 4, port 2, device 3 the key is ND04.02.03.
                    nodBoard.Nodes.Add("ND" & Format$(nSlot, "00") & "." & Format$(nPort, "00") & "." & Format$(nDevice, "00"), _
                       strPrefix & Format$(nPort, "00") & "." & Format$(nDevice, "00") & "  None", _
                       IconIndex.NODE, IconIndex.NODE)
                Next nDevice
            Next nPort
        Else
            ' Analog, Digital or PRI cards
            If InStr(nodBoard.Text, STR_DIGITAL) > 0 Or InStr(nodBoard.Text, STR_BRS) > 0 Then
                ' This letter becomes the second key character. M and D keys pass IsDevice, while
                ' P keys pass IsPort instead.
                strDevice = "M"
            ElseIf InStr(nodBoard.Text, "T1/E1/PRI") > 0 Then
                strDevice = "P"
            Else
                strDevice = "D"
            End If
            For nDevice = 1 To nNumPorts
                nodBoard.Nodes.Add("N" & strDevice & Format$(nSlot, "00") & "." & Format$(nDevice, "00"), _
                    strPrefix & Format$(nDevice, "00") & "  None", _
                    IconIndex.NODE, IconIndex.NODE)
            Next nDevice
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' Resume re-runs the statement that raised the error, so a True result retries it.
        ' Otherwise the sub ends with the nodes already added.
        If HandleException("PopulateBoard") Then Resume
        Resume PROC_EXIT

    End Sub

    '*********************************************************
    'Function  : KeepKeysetWithSerialPort
    'Purpose   : Returns whether a Keyset is to be kept with serial port
    '            Returns TRUE if only IP Address is not enough to handle
    '            Keysets with serial ports. User has an option to reject those
    '            Keysets.
    'Arguments : strText
    '            Device to be checked
    '*********************************************************
    Private Function KeepKeysetWithSerialPort(ByRef strText As String) As Boolean

        ' Any answer other than Yes returns False.
        KeepKeysetWithSerialPort = MsgBox(strText _
            & vbCrLf & vbCrLf & "This device has an associated System Serial Port, " _
            & "which is not supported in the 5000 CP. Would you like to keep this device " _
            & "without the System Serial Port? ", _
            vbQuestion Or vbYesNo, "Unsupported Device Verification") = MsgBoxResult.Yes

    End Function

    '*********************************************************
    'Function  : CanElderixNodeBeDragged
    'Purpose   : Returns whether given node can be dragged
    '            Returns TRUE if the given node can be dragged
    'Arguments : nodNode
    '            Node to be verified
    '*********************************************************
    Private Function CanElderixNodeBeDragged(ByRef nodNode As Object) As Boolean
        ' Starts True. Each refusing branch sets False with its own status text, and only the
        ' first matching branch applies.
        CanElderixNodeBeDragged = True

        ' Root nodes have no parent and are never draggable.
        If nodNode.Parent Is Nothing Then
            CanElderixNodeBeDragged = False
            Me.lblStatus.Text = " Ready"
        ElseIf Strings.Left(nodNode.Name, 2) = "AG" Then
            CanElderixNodeBeDragged = False
            Me.lblStatus.Text = " Ready"
        ElseIf nodNode.Parent.Name = KEY_UNSUPPORTED Then
            CanElderixNodeBeDragged = False
            Me.lblStatus.Text = " Unsupported cards/devices cannot be moved"
        ElseIf InStr(nodNode.Text, "Internet") > 0 Or _
            InStr(nodNode.Text, "IP Connection") Then
            CanElderixNodeBeDragged = False
            Me.lblStatus.Text = " IPRC cards/connections cannot be moved into the 5000 CP"
        End If

        ' Ready is written only when the drag is allowed, so a refusal message stays visible.
        If CanElderixNodeBeDragged Then
            Me.lblStatus.Text = " Ready"
        End If
    End Function

    '*********************************************************
    'Function  : CanIT5KNodeBeDragged
    'Purpose   : Returns whether given node can be dragged
    '            Returns TRUE if the given node can be dragged
    'Arguments : nodNode
    '            Node to be verified
    '*********************************************************
    Private Function CanIT5KNodeBeDragged(ByRef nodNode As Object) As Boolean
        Dim strText As String

        CanIT5KNodeBeDragged = True

        strText = nodNode.Text

        If nodNode.Parent Is Nothing Then
            CanIT5KNodeBeDragged = False
            Me.lblStatus.Text = " Ready"
        ElseIf IsNone(nodNode.Name) Then
            CanIT5KNodeBeDragged = False
            Me.lblStatus.Text = " Empty locations cannot be moved"
        ElseIf _
            (nodNode.Name = KEY_LOOP_START_PORTS) _
            Or (nodNode.Name = KEY_SINGLE_LINE_PORTS) _
            Or (nodNode.Name = KEY_IP_DEVICES) _
            Or (nodNode.Name = KEY_CPU_DEVICES) Then
            CanIT5KNodeBeDragged = False
            Me.lblStatus.Text = " Ready"
        ElseIf IsDevice(nodNode.Name) And _
            Not IsNumeric(Strings.Left(nodNode.Text, 1)) Then
            CanIT5KNodeBeDragged = False
            Me.lblStatus.Text = " IP Devices in the 5000 CP cannot be moved"
        ElseIf nodNode.Parent.Name = KEY_CPU_DEVICES Then
            CanIT5KNodeBeDragged = False
            Me.lblStatus.Text = " Miscellaneous devices cannot be moved"
        End If
        If CanIT5KNodeBeDragged Then
            Me.lblStatus.Text = " Ready"
        End If
    End Function

    '*********************************************************
    'Function  : IsDeviceAllowedOnModule
    'Purpose   : Returns whether Device Type can be put on Module Type or not
    '            Returns TRUE if Device Type can be put on Module Type
    'Arguments : strDeviceText
    '            Device Text to be verified
    '            strBoardText
    '            Board Text to be verified
    '*********************************************************
    Private Function IsDeviceAllowedOnModule(ByRef strDeviceText As String, _
        ByRef strBoardText As String) As Boolean
        Dim nDeviceType As Short
        Dim nBoardType As Short

        ' A device type not listed, or a listed type on a board type not paired with it, is
        ' refused.
        IsDeviceAllowedOnModule = False

        nBoardType = GetBoardTypeFromText(strBoardText)
        nDeviceType = GetDeviceNodeTypeFromText(strDeviceText)

        Select Case nDeviceType
            Case 741, 742, 890, 780, 781, 802
                If nBoardType = 845 Then
                    IsDeviceAllowedOnModule = True
                End If
            Case 119, -99, -98, -97, -95, -96
                If nBoardType = 255 Then
                    IsDeviceAllowedOnModule = True
                End If
            Case 120
                Select Case nBoardType
                    Case 881, 998, 999, 253, 1043, 1012
                        IsDeviceAllowedOnModule = True
                End Select
            Case 123
                Select Case nBoardType
                    Case 880, 885, 253, 1043, 1012
                        IsDeviceAllowedOnModule = True
                End Select
            Case 124, 125, 127, 128
                Select Case nBoardType
                    Case 253, 1043, 1012
                        IsDeviceAllowedOnModule = True
                End Select
            Case -94
                If nBoardType = 882 Then
                    IsDeviceAllowedOnModule = True
                End If
            Case 126
                Select Case nBoardType
                    Case 261, 483, 1045, 1046, 1014, 1015
                        IsDeviceAllowedOnModule = True
                End Select
            Case 1043, 1012, 1044, 1013, 1045, 1014, 1046, 1015
                Select Case nBoardType
                    Case 1006, 1007
                        IsDeviceAllowedOnModule = True
                End Select
        End Select

    End Function

    '*********************************************************
    'Function  : IsNone()
    'Purpose   : Returns if given node text represents a "None Present" node
    '            Returns TRUE if given node text represents a "None Present" node
    'Arguments : strKey
    '*********************************************************
    Private Function IsNone(ByRef strKey As String) As Boolean
        ' Empty slots are the nodes whose key begins with N, as built by PopulateBoard and
        ' MakeDeviceNone.
        IsNone = (Strings.Left(strKey, 1) = "N")
    End Function

    '*********************************************************
    'Function  : IsBoard
    'Purpose   : Returns if given node text represents a board node
    '            Returns TRUE if given node text represents a board node
    'Arguments : strKey
    '*********************************************************
    Private Function IsBoard(ByRef strKey As String) As Boolean
        ' The second key character holds the kind. A key shorter than two characters matches none
        ' of these tests.
        IsBoard = (Mid$(strKey, 2, 1) = "B")
    End Function

    '*********************************************************
    'Function  : IsPort
    'Purpose   : Returns if given node text represents a port node
    '            Returns TRUE if given node text represents a port node
    'Arguments : strKey
    '*********************************************************
    Private Function IsPort(ByRef strKey As String) As Boolean
        ' Empty slots on T1/E1/PRI boards have keys starting NP and so count as ports.
        IsPort = (Mid$(strKey, 2, 1) = "P")
    End Function

    '*********************************************************
    'Function  : IsGroup
    'Purpose   : Returns if given node text represents a Group node
    '            Returns TRUE if given node text represents a Group node
    'Arguments : strKey
    '*********************************************************
    Private Function IsGroup(ByRef strKey As String) As Boolean
        IsGroup = (Mid$(strKey, 2, 1) = "G")
    End Function

    '*********************************************************
    'Function  : IsDevice
    'Purpose   : Returns if given node text represents a device node
    '            Returns TRUE if given node text represents a device node
    'Arguments : strKey
    '*********************************************************
    Private Function IsDevice(ByRef strKey As String) As Boolean
        ' Keys of empty slots (ND, NM) also pass, so callers test IsNone first where that matters.
        IsDevice = Mid$(strKey, 2, 1) = "D" Or Mid$(strKey, 2, 1) = "M"
    End Function

    '*********************************************************
    'Function  : GetNextOpenLocation
    'Purpose   : Returns pointer to next open node
    '            Returns pointer to next open node at device level
    'Arguments : nodDevice
    '*********************************************************
    Private Function GetNextOpenLocation(ByRef nodDevice As Object) As Object
        Dim nodNext As Object

        ' The search begins after the given node and stays among its siblings. Any sibling whose
        ' text contains None counts as open. Returns Nothing when none is left.
        nodNext = nodDevice.NextNode

        While Not (nodNext Is Nothing)
            If InStr(nodNext.Text, "None") > 0 Then
                Exit While
            End If
            nodNext = nodNext.NextNode
        End While

        GetNextOpenLocation = nodNext
    End Function

    '*********************************************************
    'Function  : GetFirstOpenLocation
    'Purpose   : Returns pointer to next open node
    '            Returns pointer to first open node
    'Arguments : nodBoard
    '*********************************************************
    Private Function GetFirstOpenLocation(ByRef nodBoard As TreeNode) As TreeNode
        Dim nodFirst As TreeNode
        Dim nodNext As TreeNode

        nodNext = Nothing

        ' Unlike GetNextOpenLocation, the first child is included. Returns Nothing when the board
        ' has no children or no open one.
        If nodBoard.Nodes.Count > 0 Then
            nodFirst = nodBoard.FirstNode
            nodNext = nodFirst
            While Not (nodNext Is Nothing)
                If InStr(nodNext.Text, "None") > 0 Then
                    Exit While
                End If
                nodNext = nodNext.NextNode
            End While
        End If

        GetFirstOpenLocation = nodNext

    End Function

    '****************************************************************************
    'Function : IsDeviceSupported
    'Purpose  : Returns if given device is supported by the VM Auto Atendant
    'Inputs   : nDeviceType as short
    '           Device to be checked
    'Notes    : nDeviceType is the DEV_ constant
    '****************************************************************************
    Private Function IsDeviceSupported(ByRef nDeviceType As Short) As Boolean
        ' Only these two types are refused. Every other value, including unknown ones, counts as
        ' supported.
        Select Case nDeviceType
            Case 578, 653
                IsDeviceSupported = False
            Case Else
                IsDeviceSupported = True
        End Select
    End Function

    '****************************************************************************
    'Function : ConfirmAnalogConversion
    'Purpose  : Confirms with user if needs to convert any ADKD/DPM to MDPM/DDKD
    '           and any DualKeyset to two ADKs
    'Inputs   : strText
    '           Device text to be checked for
    '****************************************************************************
    Private Function ConfirmAnalogConversion(ByRef strText As String) As Boolean

        ' Text with neither DPM nor Dual returns True without asking. DPM is tested first, so text
        ' with both gets only the DPM prompt.
        ConfirmAnalogConversion = True
        If InStr(strText, "DPM") <> 0 Then
            If MsgBox(strText _
                & vbCrLf & vbCrLf & _
                "This Analog Keyset/DPM will be converted to a " & m_strDigitalEndpointText & _
                "/MDPM. This operation cannot be undone. Would you like to continue?", _
                MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                "Confirm Digital Device Conversion") = vbNo Then
                ConfirmAnalogConversion = False
            End If
        ElseIf InStr(strText, "Dual") <> 0 Then
            If MsgBox(strText _
                & vbCrLf & vbCrLf & _
                "This Dual Keyset pair will be converted to two " & m_strDigitalEndpointText & _
                "s. This operation cannot be undone. Would you like to continue?", _
                MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                        "Confirm Digital Device Conversion") = vbNo Then
                ConfirmAnalogConversion = False
            End If
        End If

    End Function

    '****************************************************************************
    'Function : IsT1E1ModuleOrPort ()
    'Purpose  : Returns if given text is a T1E1 Module
    'Inputs   : strBoardText
    '****************************************************************************
    Private Function IsT1E1ModuleOrPort(ByRef strBoardText As String) As Boolean

        ' Unlike PopulateBoard, this matches T1 or E1 anywhere in the text, so T1/E1/PRI boards
        ' count here.
        IsT1E1ModuleOrPort = (InStr(strBoardText, STR_T1) > 0 _
                Or InStr(strBoardText, STR_E1) > 0)

    End Function

    '****************************************************************************
    'Function : IsLSOrSLPorts ()
    'Purpose  : Returns if given text is a LS or SL Port
    'Inputs   : strBoardText
    '****************************************************************************
    Private Function IsLSOrSLPorts(ByRef strBoardText As String) As Boolean

        ' Only text ending exactly in " Ports", with the leading space, matches.
        IsLSOrSLPorts = (Strings.Right(strBoardText, Len(" Ports")) = " Ports")

    End Function

    '****************************************************************************
    'Function : MakeDeviceNone()
    'Purpose  : Changes given device into none and renames the node name correctly
    'Inputs   : nodDevice
    '           Node to be changed
    '****************************************************************************
    Private Sub MakeDeviceNone(ByRef nodDevice As Object)
        Dim nLen As Short
        Dim strText As String

        strText = nodDevice.Text

        nLen = GetHardwareAddressChars(strText)

        nodDevice.Text = strText

        Select Case nLen
            Case 2
                nodDevice.Name = "ND" & Format$(CShort(GetSlotFromText(nodDevice.Parent.Text)), "00") _
                    & "." & Strings.Left(nodDevice.Text, 2)
                ' Parent slot 4 and text starting 03 give key ND04.03 and text 03  None.
                nodDevice.Text = Strings.Left(nodDevice.Text, 2) & "  None"
            Case Else
                ' Keeps the old second key letter and drops the first three address characters.
                ' With nLen 8 and text 00104.07, the key becomes N, that letter, then 04.07.
                nodDevice.Name = "N" & Mid$(nodDevice.Name, 2, 1) & _
                    Mid$(nodDevice.Text, 4, nLen - 4 + 1)
                nodDevice.Text = Strings.Left(nodDevice.Text, nLen) & "  None"
        End Select

        nodDevice.Tag = ""
        ' These icons match the ones PopulateBoard gives empty slots.
        nodDevice.ImageIndex = IconIndex.NODE
        nodDevice.SelectedImageIndex = IconIndex.NODE
    End Sub

    '*********************************************************
    'Function  : IsSameType
    'Purpose   : Returns whether given text from Elderix board is of same type
    '            as given IT5K board. Even though the devices may be supported
    '            in VM and not in CP, this function returns TRUE if Elderix Board
    '            belongs to IT5K Module even though the Elderix Board may not
    '            have anything connected to it.
    'Arguments : strElderix
    '            Elderix board text
    '            strIT5K
    '            IT5K board text
    '*********************************************************
    Private Function IsSameType(ByRef strElderix As String, ByRef strIT5K As String) As Boolean
        Dim nElderixType As Short
        Dim nIT5KType As Short

        IsSameType = False

        nElderixType = GetBoardTypeFromText(strElderix)
        nIT5KType = GetBoardTypeFromText(strIT5K)

        ' The mapping runs one way. With 253 as the source and 1006 as the target it matches, but
        ' with the arguments swapped it does not. Unlisted source types never match.
        Select Case nElderixType
            Case 253
                Select Case nIT5KType
                    Case 253, 1006, 1007, 1043, 1012
                        IsSameType = True
                End Select
            Case 491
                Select Case nIT5KType
                    Case 491, 1006, 1007, 1044, 1013
                        IsSameType = True
                End Select
            Case 261
                Select Case nIT5KType
                    Case 261, 1006, 1007, 1045, 1014
                        IsSameType = True
                End Select
            Case 483
                Select Case nIT5KType
                    Case 483, 1006, 1007, 1046, 1015
                        IsSameType = True
                End Select
            Case 247, 255, 260, 257
                Select Case nIT5KType
                    Case 255
                        IsSameType = True
                End Select
            Case 254, 263
                Select Case nIT5KType
                    Case 881, 998, 999
                        IsSameType = True
                End Select
            Case 251, 252, 258, 259, 326, 327
                Select Case nIT5KType
                    Case 880, 885
                        IsSameType = True
                End Select
            Case 576, 577
                Select Case nIT5KType
                    Case 882
                        IsSameType = True
                End Select
        End Select

    End Function

    '****************************************************************************
    'Function : GetT1E1PRIPortName()
    'Purpose  : Returns the prefix for the board
    'Inputs   : strText
    '           Text to get Prefix from
    '****************************************************************************
    Private Function GetT1E1PRIPortName(ByRef strText As String) As String

        ' T1 is tested first. Text without T1 always yields an E1 name, even when E1 is absent
        ' too.
        If InStr(strText, STR_T1) > 0 Then
            If InStr(strText, STR_PRIMARY) Then
                GetT1E1PRIPortName = "T1/PRI"
            Else
                GetT1E1PRIPortName = STR_T1
            End If
        ElseIf InStr(strText, STR_PRIMARY) Then
            GetT1E1PRIPortName = "E1/PRI"
        Else
            GetT1E1PRIPortName = STR_E1
        End If
    End Function

End Class
