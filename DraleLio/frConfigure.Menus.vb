' Handles the configuration form's context-menu commands, resize layout, drag-over and timer
' events for the two trees tvElderix and tvIT5K. Each menu handler works on m_nodContext, the node
' the menu was opened on. It rewrites that node's Text, Name and image index, adds or removes
' child nodes, or passes it to PopulateBoard, PopulatePort, RemoveDeviceFromIT5K,
' RemovePortFromIT5K or RemoveBoardFromIT5K, and the delete, unequip and uninstall commands finish
' with CleanupAfterDragDrop. During a drag, tvElderix_DragOver records m_nodDestinationElderix and
' the drop effect, tmrHover expands a hovered board, port or group, and the scroll timers step a
' tree one line in the direction held in m_nScrollDir. The counter m_nSLM4Modules decides whether
' the Single Line Module - 4 menu stays enabled.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form

#Region "Constants"

	''' <summary>
	''' Standard Win32 vertical scroll message, sent to a tree's window handle by the scroll timers.
	''' </summary>
	Private Const WM_VSCROLL As Integer = &H115
	''' <summary>
	''' Win32 scroll codes passed as wParam with WM_VSCROLL: scroll up or down by one line.
	''' </summary>
	Private Const SB_LINEUP As Integer = 0
	Private Const SB_LINEDOWN As Integer = 1

#End Region 'Constants

#Region "Declarations"

	''' <summary>
	''' ANSI SendMessage from user32, called with the tree handle converted by Handle.ToInt32 to
	''' match the Integer hWnd parameter.
	''' </summary>
	Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Long) As Integer

	' The ClickedOn tree node.

#End Region 'Declarations

#Region "Private Methods"

	''' <summary>
	''' Keeps the two trees side by side and pins the status label and buttons to the right and
	''' bottom edges. Width and height are handled separately, so below 376 wide or 200 high that
	''' dimension keeps its last layout.
	''' </summary>
	Private Sub frConfigure_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize

        ' Skipped while IsInitializing is true, so the layout is not recalculated during form
        ' setup.
        If IsInitializing Then Exit Sub

        If Me.Width >= 376 Then
            lblInformation.Width = Me.Width - m_nLabelOffsetWidth
            ' The width left after the fixed offsets is split evenly between the trees. Math.Round
            ' rounds a midpoint to even, so 401 spare pixels gives each tree Round(200.5) = 200.
            tvElderix.Width = System.Math.Round((Me.Width - m_nTreeOffsetWidth - m_nTreeOffsetBetween) / 2.0#)
            tvIT5K.Width = System.Math.Round((Me.Width - m_nTreeOffsetWidth - m_nTreeOffsetBetween) / 2.0#)
            ' Right-aligns the IT5K tree so its right edge sits m_nTreeOffsetWidth from the form's
            ' right edge.
            tvIT5K.Left = Me.Width - tvIT5K.Width - m_nTreeOffsetWidth
            lblStatus.Width = Me.Width - m_nLabelOffsetWidth
            btnClear.Left = Me.Width - m_nButtonClearOffsetFromRight
            btnFinish.Left = Me.Width - m_nButtonFinishOffsetFromRight
            btnCancel.Left = Me.Width - m_nButtonCancelOffsetFromRight
        End If

        If Me.Height >= 200 Then
            tvElderix.Height = Me.Height - m_nTreeOffsetHeight
            tvIT5K.Height = Me.Height - m_nTreeOffsetHeight
            lblStatus.Top = Me.Height - m_nLabelStatusOffsetFromBottom
            btnHelp.Top = Me.Height - m_nButtonOffsetFromBottom
            btnClear.Top = Me.Height - m_nButtonOffsetFromBottom
            btnFinish.Top = Me.Height - m_nButtonOffsetFromBottom
            btnCancel.Top = Me.Height - m_nButtonOffsetFromBottom
        End If

    End Sub

    Private Sub frConfigure_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' FormClosed fires however the form is closed, so m_bConfigurationDone is set on every
        ' close path.
        m_bConfigurationDone = True
    End Sub

    ''' <summary>
    ''' Turns a two-port loop start module into a four-port one by changing the trailing digit of
    ''' the node text and adding ports 03 and 04 as unequipped children.
    ''' </summary>
    Public Sub mnuConvertLS2ToLS4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertLS2ToLS4.Click
        Dim strPort As String
        Dim strSlot As String
        Dim strNodeKey As String

        ' Replaces only the last character, e.g. "... Loop Start Module - 2" becomes "... Loop
        ' Start Module - 4". The text must end with the port count.
        m_nodContext.Text = VB.Left(m_nodContext.Text, Len(m_nodContext.Text) - 1) & "4"

        strSlot = GetSlotFromText(m_nodContext.Text)
        ' The slot is zero-padded to two digits, so slot "5" gives port "05", child keys "ND05.03"
        ' and "ND05.04", and texts m_strLocalNodeNumber & "05.03  None" and "05.04  None".
        strPort = Format(CShort(strSlot), "00")
        strNodeKey = m_strLocalNodeNumber & strPort

        m_nodContext.Nodes.Add("ND" & strPort & ".03", strNodeKey & ".03  None", uElderixImages.UnequippedPort, uElderixImages.UnequippedPort)
        m_nodContext.Nodes.Add("ND" & strPort & ".04", strNodeKey & ".04  None", uElderixImages.UnequippedPort, uElderixImages.UnequippedPort)

    End Sub

    ''' <summary>
    ''' Reverses the LS2-to-LS4 conversion, keeping the first two port children and removing the
    ''' next two.
    ''' </summary>
    Public Sub mnuConvertLS4ToLS2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertLS4ToLS2.Click
        Dim nod As Object
        m_nodContext.Text = VB.Left(m_nodContext.Text, Len(m_nodContext.Text) - 1) & "2"
        ' nod is the second child. Removing nod.NextNode twice first removes the third child, then
        ' the former fourth child, which has moved up to follow nod.
        nod = m_nodContext.FirstNode.NextNode
        m_nodContext.Nodes.RemoveAt(nod.NextNode.index)
        m_nodContext.Nodes.RemoveAt(nod.NextNode.index)

    End Sub

    ''' <summary>
    ''' Turns a single T1/E1/PRI module into the dual one by adding a second port node and
    ''' populating it.
    ''' </summary>
    Public Sub mnuConvertT1MToT1M2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertT1MToT1M2.Click
        Dim nodNewPort As Object
        Dim strPort As String
        Dim strSlot As String
        Dim strNodeKey As String

        ' Cuts the last 16 characters, the length of "T1/E1/PRI Module", and appends "Dual
        ' T1/E1/PRI Module". The text must end with the shorter module name.
        m_nodContext.Text = VB.Left(m_nodContext.Text, Len(m_nodContext.Text) - Len("T1/E1/PRI Module")) & "Dual T1/E1/PRI Module"

        strSlot = GetSlotFromText(m_nodContext.Text)
        ' The new port is always port 02 of the slot, e.g. slot 5 gives key "NP05.02".
        strPort = Format(CShort(strSlot), "00") & "." & "02"
        strNodeKey = m_strLocalNodeNumber & strPort
        nodNewPort = m_nodContext.Nodes.Add("NP" & strPort, strNodeKey & "  None", uElderixImages.UnequippedPort, uElderixImages.UnequippedPort)

        PopulatePort(nodNewPort)

    End Sub

    ''' <summary>
    ''' Reverses the T1M-to-T1M2 conversion by dropping the last 21 characters, the length of the
    ''' dual name, and removing the last child port.
    ''' </summary>
    Public Sub mnuConvertT1M2ToT1M_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertT1M2ToT1M.Click

        m_nodContext.Text = VB.Left(m_nodContext.Text, Len(m_nodContext.Text) - Len("Dual T1/E1/PRI Module")) & "T1/E1/PRI Module"

        ' The port is removed from IT5K while its tree node still exists. The node is taken out of
        ' the tree only afterwards.
        RemovePortFromIT5K(m_nodContext.LastNode)
        m_nodContext.Nodes.RemoveAt((m_nodContext.LastNode).Index)

    End Sub

    ''' <summary>
    ''' Versions are compared as strings, and the checks run from highest to lowest, so "31" and
    ''' above gets "86xx", from "24" gets the CallaTor name, and anything lower gets the generic
    ''' name.
    ''' </summary>
    Public Sub mnuConvertToIPEndpoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertToIPEndpoint.Click
        If m_strTgtVersion >= "31" Then
            Call MenuConvertIPDeviceType("86xx", uElderixImages.IPEndpoint)
        ElseIf m_strTgtVersion >= "24" Then
            Call MenuConvertIPDeviceType("CallaTor IP Endpoint", uElderixImages.IPEndpoint)
        Else
            Call MenuConvertIPDeviceType("IP Endpoint", uElderixImages.IPEndpoint)
        End If
    End Sub

    Public Sub mnuConvertToIPSoftphone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertToIPSoftphone.Click
        ' The CallaTor softphone name applies only from version 24 up to, but not including, 31.
        If m_strTgtVersion >= "24" And m_strTgtVersion < "31" Then
            Call MenuConvertIPDeviceType("CallaTor IP Softphone", uElderixImages.IPSoftphone)
        Else
            Call MenuConvertIPDeviceType("IP Softphone", uElderixImages.IPSoftphone)
        End If
    End Sub

    ''' <summary>
    ''' From version "31" the Elderix endpoint is shown by its model range, below that by its
    ''' descriptive name.
    ''' </summary>
    Public Sub mnuConvertToElderixIPEndpoint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuConvertToElderixIPEndpoint.Click
        If m_strTgtVersion >= "31" Then
            Call MenuConvertIPDeviceType("52xx/53xx", uElderixImages.ElderixIPEndpoint)
        Else
            Call MenuConvertIPDeviceType("Elderix IP Endpoint", uElderixImages.ElderixIPEndpoint)
        End If
    End Sub

    ''' <summary>
    ''' The order of the checks matters. Names that contain a shorter name ("CallaTor IP Endpoint",
    ''' "Elderix IP Endpoint", "CallaTor IP Softphone") are tried before "IP Endpoint" and "IP
    ''' Softphone". Otherwise the shorter match would replace only the tail and leave the prefix in
    ''' the text.
    ''' </summary>
    Private Sub MenuConvertIPDeviceType(ByRef strNewText As String, ByRef nImage As Short)
        ' 1-based position of the matched device name in the node text, or 0 when no name matched.
        Dim nDevNeedsConverted As Short
        ' Length of the matched name, used to cut exactly that name out of the text.
        Dim nDevConvertedLen As Short

        nDevNeedsConverted = InStr(m_nodContext.Text, "CallaTor IP Endpoint")

        If nDevNeedsConverted > 0 Then
            nDevConvertedLen = Len("CallaTor IP Endpoint")
        Else
            nDevNeedsConverted = InStr(m_nodContext.Text, "Elderix IP Endpoint")
            If nDevNeedsConverted > 0 Then
                nDevConvertedLen = Len("Elderix IP Endpoint")
            Else
                nDevNeedsConverted = InStr(m_nodContext.Text, "CallaTor IP Softphone")
                If nDevNeedsConverted > 0 Then
                    nDevConvertedLen = Len("CallaTor IP Softphone")
                Else
                    nDevNeedsConverted = InStr(m_nodContext.Text, "IP Softphone")
                    If nDevNeedsConverted > 0 Then
                        nDevConvertedLen = Len("IP Softphone")
                    Else
                        nDevNeedsConverted = InStr(m_nodContext.Text, "IP Endpoint")
                        If nDevNeedsConverted > 0 Then
                            nDevConvertedLen = Len("IP Endpoint")
                        Else
                            nDevNeedsConverted = InStr(m_nodContext.Text, "86xx")
                            If nDevNeedsConverted > 0 Then
                                nDevConvertedLen = Len("86xx")
                            Else
                                nDevNeedsConverted = InStr(m_nodContext.Text, "52xx/53xx")
                                If nDevNeedsConverted > 0 Then
                                    nDevConvertedLen = Len("52xx/53xx")
                                Else
                                    ' Last fallback. Its length is set even when InStr returns 0,
                                    ' but the replacement below only runs for a positive position.
                                    nDevNeedsConverted = InStr(m_nodContext.Text, "IP Single Line Adapter")
                                    nDevConvertedLen = Len("IP Single Line Adapter")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If nDevNeedsConverted > 0 Then
            ' Splices the new name over the old one. For "A IP Endpoint B" (length 15, match at 3,
            ' length 11), Left keeps "A ", Right keeps 15-3-11+1 = 2 characters " B", and the
            ' result is "A 86xx B".
            m_nodContext.Text = VB.Left(m_nodContext.Text, nDevNeedsConverted - 1) & strNewText & VB.Right(m_nodContext.Text, Len(m_nodContext.Text) - nDevNeedsConverted - nDevConvertedLen + 1)
            ' The image changes only when a known name was found. Otherwise the node is left
            ' untouched.
            m_nodContext.ImageIndex = nImage
            m_nodContext.SelectedImageIndex = nImage
        End If
    End Sub

    Public Sub mnuBasicRateModuleS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuBasicRateModuleS.Click
        Call InstallModule("Basic Rate Module - 2", m_nodContext)
    End Sub

    ''' <summary>
    ''' Debug aid: shows the context node's key in the status bar. The other DEBUG ShowKey handlers
    ''' below do the same.
    ''' </summary>
    Public Sub mnuDEBUGDeviceShowKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUGDeviceShowKey.Click
        lblStatus.Text = m_nodContext.Name
    End Sub

    Public Sub mnuDEBUGInstallModuleShowKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUGInstallModuleShowKey.Click
        lblStatus.Text = m_nodContext.Name
    End Sub

    Public Sub mnuDEBUGModifyModuleShowKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUGModifyModuleShowKey.Click
        lblStatus.Text = m_nodContext.Name
    End Sub

    Public Sub mnuDEBUGInstallDEIShowKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUGInstallDEIShowKey.Click
        lblStatus.Text = m_nodContext.Name
    End Sub

    Public Sub mnuDEBUGInstallPortShowKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUGInstallPortShowKey.Click
        lblStatus.Text = m_nodContext.Name
    End Sub

    Public Sub mnuDEBUGModifyPortShowKey_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUGModifyPortShowKey.Click
        lblStatus.Text = m_nodContext.Name
    End Sub

    ''' <summary>
    ''' Deletes the context device after confirmation. An MGCP gateway that still has endpoints in
    ''' the database has each endpoint removed before the gateway itself.
    ''' </summary>
    Public Sub mnuDeviceNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDeviceNone.Click
        Dim bIsMGCPGateway As Boolean
        Dim rsmgcp As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim sSQLMGCP As String
        Dim dev_id As Object

        rsmgcp = Nothing
        On Error GoTo ErrHandler
        bIsMGCPGateway = False
        'set indication of MGCP device
        If InStr(m_nodContext.Text, "MGCP Gateway") > 0 Then
            ' Drops the first two characters of the node key and takes the numeric rest as the
            ' gateway device id, e.g. a key "ID42" queries gateway 42.
            sSQLMGCP = "SELECT * FROM [MGCPEndpoints] WHERE [mgcp_gateway_device_id] = " & Val(VB.Right(m_nodContext.Name, Len(m_nodContext.Name) - 2))
            rsmgcp = m_dbSource.OpenRecordset(sSQLMGCP)
            ' A gateway with no endpoint rows is treated like any other device and takes the plain
            ' delete path. Its recordset stays open until the cleanup at L0.
            bIsMGCPGateway = Not rsmgcp.EOF()
        End If

        If bIsMGCPGateway Then
            If MsgBox(m_nodContext.Text & vbCrLf & vbCrLf & "Deleting this MGCP Gateway will also delete all associated MGCP Endpoints. Are you sure you want to delete this device?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Device Delete") = MsgBoxResult.Yes Then
                'Iterate through MGCP Endpoints
                While Not rsmgcp.EOF()
                    dev_id = Nothing
                    ' Find returns an empty array when no node has the key, and indexing (0) then
                    ' fails. The resumed error leaves dev_id as Nothing, so missing endpoints are
                    ' skipped.
                    On Error Resume Next
                    dev_id = tvIT5K.Nodes.Find("ID" & rsmgcp.Fields("device_id").Value(), True)(0)
                    On Error GoTo ErrHandler
                    If dev_id IsNot Nothing Then
                        ' Each endpoint gets the same SetNodeSelected-then-remove sequence used
                        ' for a single device.
                        SetNodeSelected(dev_id, 0)
                        RemoveDeviceFromIT5K(dev_id, "", "")
                    End If
                    rsmgcp.MoveNext()
                End While
                ' Closed and cleared here so the cleanup at L0 does not close it a second time.
                rsmgcp.Close()
                rsmgcp = Nothing
                ' The gateway is removed only after all of its endpoints.
                SetNodeSelected(m_nodContext, 0)
                RemoveDeviceFromIT5K(m_nodContext, "", "")
                Call CleanupAfterDragDrop()
            End If
        Else
            If MsgBox(m_nodContext.Text & vbCrLf & vbCrLf & "Are you sure you want to delete this device?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Confirm Device Delete") = MsgBoxResult.Yes Then
                SetNodeSelected(m_nodContext, 0)
                RemoveDeviceFromIT5K(m_nodContext, "", "")
                Call CleanupAfterDragDrop()
            End If
        End If

' Common exit: closes a recordset still open after the plain delete path or a "No" answer,
' ignoring any error from Close.
L0:     On Error Resume Next
        If rsmgcp IsNot Nothing Then rsmgcp.Close()
        Exit Sub

ErrHandler: 
        ' HandleException returning True retries the failing statement. Otherwise the handler
        ' leaves through the cleanup at L0.
        If HandleException("mnuDeviceNone_Click") Then Resume 
        Resume L0
    End Sub

    Public Sub mnuDualT1E1PRIModule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDualT1E1PRIModule.Click
        ' Expanded after installing so the ports created by PopulateBoard are visible.
        Call InstallModule("Dual T1/E1/PRI Module", m_nodContext)
        m_nodContext.Expand()
    End Sub

    Public Sub mnuE1PRI_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuE1PRI.Click
        Call InstallPort("E1/PRI")
    End Sub

    Public Sub mnuE1PRIModule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuE1PRIModule.Click
        Call InstallModule("E1/PRI Module", m_nodContext)
    End Sub

    Public Sub mnuLoopStartModule2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLoopStartModule2.Click
        Call InstallModule("Loop Start Module - 2", m_nodContext)
    End Sub

    Public Sub mnuLoopStartModule4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLoopStartModule4.Click
        Call InstallModule("Loop Start Module - 4", m_nodContext)
    End Sub

    Public Sub mnuSingleLineModule4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSingleLineModule4.Click
        Call InstallModule("Single Line Module - 4", m_nodContext)
        ' Counted only after the module has been installed.
        Call IncrementSLM4Modules()
    End Sub

    ''' <summary>
    ''' Counts installed Single Line Module - 4 boards. On HX the menu always stays enabled.
    ''' Otherwise it is enabled only while the count is below MetaDatabase.GetSLM4Boards, e.g. with
    ''' a limit of 2 the second install disables it.
    ''' </summary>
    Private Sub IncrementSLM4Modules()
        m_nSLM4Modules = m_nSLM4Modules + 1
        If IsHX() Then
            mnuSingleLineModule4.Enabled = True
        Else
            mnuSingleLineModule4.Enabled = (m_nSLM4Modules < MetaDatabase.GetSLM4Boards) '2000-22
        End If
    End Sub

    ''' <summary>
    ''' Mirror of IncrementSLM4Modules. Dropping from 2 to 1 under a limit of 2 re-enables the menu.
    ''' </summary>
    Private Sub DecrementSLM4Modules()
        m_nSLM4Modules = m_nSLM4Modules - 1
        If IsHX() Then
            mnuSingleLineModule4.Enabled = True
        Else
            mnuSingleLineModule4.Enabled = (m_nSLM4Modules < MetaDatabase.GetSLM4Boards) '2000-22
        End If
    End Sub

    Public Sub mnuT1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuT1.Click
        Call InstallPort(STR_T1)
    End Sub

    Public Sub mnuT1E1PRIModule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuT1E1PRIModule.Click
        Call InstallModule("T1/E1/PRI Module", m_nodContext)
        m_nodContext.Expand()
    End Sub

    Public Sub mnuPortNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPortNone.Click
        ' Answering No leaves the port and tree unchanged.
        If MsgBox(m_nodContext.Text & vbCrLf & vbCrLf & _
                  "Are you sure you want to unequip this port?", _
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                  "Confirm Port Unequip") = MsgBoxResult.Yes Then

            RemovePortFromIT5K(m_nodContext)
            CleanupAfterDragDrop()
        End If
    End Sub

    Public Sub mnuT1Module_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuT1Module.Click
        Call InstallModule("T1 Module", m_nodContext)
    End Sub

    Public Sub mnuT1PRI_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuT1PRI.Click
        Call InstallPort("T1/PRI")
    End Sub

    Public Sub mnuT1PRIModule_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuT1PRIModule.Click
        Call InstallModule("T1/PRI Module", m_nodContext)
    End Sub

    Public Sub mnuDigitalEndpointModule16_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDigitalEndpointModule16.Click
        Call InstallModule("Digital Endpoint Module - 16", m_nodContext)
    End Sub

    Public Sub mnuDigitalDesktopModule16_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDigitalDesktopModule16.Click
        Call InstallModule("Digital Desktop Module - 16", m_nodContext)
    End Sub

    Public Sub mnuSingleLineModule8_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSingleLineModule8.Click
        Call InstallModule("Single Line Module - 8", m_nodContext)
    End Sub

    ''' <summary>
    ''' Turns a slot node into an installed module. The key becomes "CB" plus the two-digit slot
    ''' (slot 7 gives "CB07"), the text becomes the slot label plus the module name, and image 1 is
    ''' set before PopulateBoard builds the children.
    ''' </summary>
    Private Sub InstallModule(ByRef strModuleText As String, ByRef nodModule As Object)
        Dim strSlot As String
        Dim nSlot As Short

        ' The slot number is read from the node's current text, so it must still hold its slot
        ' label.
        strSlot = GetSlotFromText(nodModule.Text)
        nSlot = CShort(strSlot)

        With nodModule
            .Name = "CB" & Format(nSlot, "00")
            .Text = GetSlotTextFromSlot(nSlot) & strModuleText
            .ImageIndex = 1
            .SelectedImageIndex = 1
        End With

        PopulateBoard(nodModule, nSlot)

    End Sub

    Private Sub InstallPort(ByRef strModuleText As String)
        ' The first 8 characters of the text are the port label. They are kept both as the key
        ' suffix after "CP" and as the start of the new text, followed by STR_SPACES and the port
        ' type.
        m_nodContext.Name = "CP" & VB.Left(m_nodContext.Text, 8)
        m_nodContext.Text = VB.Left(m_nodContext.Text, 8) & STR_SPACES & strModuleText
        m_nodContext.ImageIndex = 3
        m_nodContext.SelectedImageIndex = 3

        PopulatePort(m_nodContext)
    End Sub

    ''' <summary>
    ''' After confirmation, removes the board from IT5K and tidies the trees. Answering No does
    ''' nothing.
    ''' </summary>
    Public Sub mnuUninstalled_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUninstalled.Click
        If MsgBox(m_nodContext.Text & vbCrLf & vbCrLf & _
                  "Are you sure you want to uninstall this module?", _
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                  "Confirm Module Uninstall") = MsgBoxResult.Yes Then

            RemoveBoardFromIT5K(m_nodContext)
            CleanupAfterDragDrop()

        End If
    End Sub

	''' <summary>
	''' Expands a hovered board, port or group during a drag, except while a board is being dragged.
	''' The timer is then stopped, so each hover expands at most once.
	''' </summary>
	Private Sub tmrHover_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrHover.Tick

        If (Not m_nodHover Is Nothing) And (Not m_oDragNode Is Nothing) Then
            Dim bCanExpand As Boolean

            bCanExpand = IsBoard(m_nodHover.Name) Or IsPort(m_nodHover.Name) Or IsGroup(m_nodHover.Name)

            If bCanExpand And Not m_bDraggingBoard Then
                m_nodHover.Expand()
                tmrHover.Enabled = False
            End If
        End If

    End Sub

	''' <summary>
	''' Auto-scroll step for tvElderix while dragging: one line up when m_nScrollDir is -1,
	''' otherwise one line down.
	''' </summary>
	Private Sub tmrElderixScroll_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElderixScroll.Tick

		If m_nScrollDir = -1 Then
            SendMessage(tvElderix.Handle.ToInt32, WM_VSCROLL, SB_LINEUP, 1)
        Else
            SendMessage(tvElderix.Handle.ToInt32, WM_VSCROLL, SB_LINEDOWN, 1)
        End If

    End Sub

	''' <summary>
	''' Same one-line auto-scroll step for tvIT5K, using the same shared m_nScrollDir.
	''' </summary>
	Private Sub tmrIT5KScroll_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrIT5KScroll.Tick

        If m_nScrollDir = -1 Then
            SendMessage(tvIT5K.Handle.ToInt32, WM_VSCROLL, SB_LINEUP, 1)
        Else
            SendMessage(tvIT5K.Handle.ToInt32, WM_VSCROLL, SB_LINEDOWN, 1)
        End If

    End Sub

    ''' <summary>
    ''' Runs only when the node just clicked is the same node recorded for the double click. Boards
    ''' are ignored so their click is handled normally.
    ''' </summary>
    Private Sub HandleDoubleClick()

        Dim nodFirst As Windows.Forms.TreeNode
        Dim nodParent As Windows.Forms.TreeNode

        If (Not m_oNodeJustClicked Is Nothing) And (Not m_nodForDoubleClick Is Nothing) Then
            If IsSameNode(m_oNodeJustClicked, m_nodForDoubleClick) Then

                ' If it's a card, don't do anything.  This allows
                ' the click of a card to be handled regularly.
                If Not IsBoard(m_nodForDoubleClick.Name) Then
                    ' The clicked node is set with 0 first. The sibling loop below then sets every
                    ' child of its parent, the clicked node included, with 1.
                    Call SetNodeSelected(m_nodForDoubleClick, 0)

                    nodParent = m_nodForDoubleClick.Parent

                    nodFirst = nodParent.FirstNode
                    ' Do...Loop While runs at least once, which holds because the parent always
                    ' has the clicked node as a child.
                    Do
                        Call SetNodeSelected(nodFirst, 1)
                        nodFirst = nodFirst.NextNode
                    Loop While Not nodFirst Is Nothing
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Decides whether the node under the pointer in tvElderix can take the dragged node. It stores
    ''' the result in m_nodDestinationElderix, sets the drop effect and status text, and then hands
    ''' auto-scrolling to HandleScroll.
    ''' </summary>
    Private Sub tvElderix_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvElderix.DragOver

        On Error GoTo ErrHandler

        Dim nodHover As System.Windows.Forms.TreeNode
        Dim strLegalDrop As String
        Dim strNodeType As String

		' The hover-expand timer is stopped on every drag-over event for this tree.
		tmrHover.Enabled = False

        strLegalDrop = ""
        strNodeType = ""

        ' Drag coordinates are in screen space and are converted to tree client coordinates before
        ' the hit test.
        nodHover = tvElderix.GetNodeAt(tvElderix.PointToClient(New Point(e.X, e.Y)))

        If Not nodHover Is Nothing Then

            ' The same node as last time is kept as the destination without re-checking it.
            If IsSameNode(m_nodDestinationElderix, nodHover) = True Then
            ElseIf nodHover.Name = m_oDragNode.Name Then
                ' A node cannot be dropped on itself.
                nodHover = Nothing
            ElseIf nodHover.Name = KEY_EXCLUDED Then

                ' The excluded node is never a target. The message reads "Cards ... within" when
                ' dragging from Elderix and "Modules ... into" otherwise.
                nodHover = Nothing

                If m_bDraggingElderix = True Then
                    strLegalDrop = "within"
                    strNodeType = "Card"
                Else
                    strLegalDrop = "into"
                    strNodeType = "Module"
                End If

                lblStatus.Text = " " & strNodeType & "s and devices cannot be moved " & strLegalDrop & " the Elderix view"
            ElseIf m_oDragNode.Parent.Name = KEY_EXCLUDED Then
                nodHover = Nothing
            End If

        End If

        ' Stored even when Nothing, so a later drop sees that no legal destination exists.
        m_nodDestinationElderix = nodHover

        If nodHover Is Nothing Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.Move
            lblStatus.Text = " Ready"
        End If

		' Only this tree's scroll timer should run while the pointer is over it, so the IT5K one
		' is stopped.
		tmrIT5KScroll.Enabled = False
        ' HandleScroll receives this tree's timer, its height and the pointer's client Y, the
        ' inputs it needs to judge nearness to the top or bottom edge.
        Call HandleScroll(tmrElderixScroll, CShort(tvElderix.Height), tvElderix.PointToClient(New Point(e.X, e.Y)).Y)
L0:     Exit Sub

ErrHandler:
        ' A True result from HandleException retries the failing statement. Otherwise the handler
        ' exits through L0.
        If HandleException("tvElderix_DragOver") Then Resume
        Resume L0
    End Sub


#End Region 'Private Methods

End Class
