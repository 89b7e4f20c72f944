Partial Class frConfigure
#Region "VB6 to VBNet Convertors"
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Starts with no text and zero width inside lblStatus's strip; AutoSize grows it once Text is
    ''' set, and being added to Controls first keeps it in front.
    ''' </summary>
    Friend WithEvents lblDebug As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frConfigure))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuDevice = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDeviceNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertToIPEndpoint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertToIPSoftphone = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertToElderixIPEndpoint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDEBUGDeviceShowKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModifyModule = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuUninstalled = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertT1MToT1M2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertLS4ToLS2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertLS2ToLS4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConvertT1M2ToT1M = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDEBUGModifyModuleShowKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInstallModule = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuBasicRateModuleS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDigitalDesktopModule16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDualT1E1PRIModule = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuE1PRIModule = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoopStartModule2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoopStartModule4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSingleLineModule4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuT1Module = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuT1E1PRIModule = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuT1PRIModule = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDEBUGInstallModuleShowKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInstallDEIModule = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDigitalEndpointModule16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSingleLineModule8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDEBUGInstallDEIShowKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInstallPort = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuT1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuT1PRI = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuE1PRI = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDEBUGInstallPortShowKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModifyPort = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPortNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDEBUGModifyPortShowKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.tvExcluded = New System.Windows.Forms.TreeView()
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.tmrElderixScroll = New System.Windows.Forms.Timer(Me.components)
        Me.tmrHover = New System.Windows.Forms.Timer(Me.components)
        Me.tmrIT5KScroll = New System.Windows.Forms.Timer(Me.components)
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.tvElderix = New System.Windows.Forms.TreeView()
        Me.tvIT5K = New System.Windows.Forms.TreeView()
        Me.lblInformation = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblDebug = New System.Windows.Forms.Label()
        Me.tmrDoubleClick = New System.Windows.Forms.Timer(Me.components)
        Me.mnuDevice.SuspendLayout()
        Me.mnuModifyModule.SuspendLayout()
        Me.mnuInstallModule.SuspendLayout()
        Me.mnuInstallDEIModule.SuspendLayout()
        Me.mnuInstallPort.SuspendLayout()
        Me.mnuModifyPort.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuDevice
        '
        Me.mnuDevice.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeviceNone, Me.mnuConvertToIPEndpoint, Me.mnuConvertToIPSoftphone, Me.mnuConvertToElderixIPEndpoint, Me.mnuDEBUGDeviceShowKey})
        Me.mnuDevice.Name = "mnuDevice"
        Me.mnuDevice.Size = New System.Drawing.Size(225, 114)
        Me.mnuDevice.Text = "Device"
        '
        'mnuDeviceNone
        '
        Me.mnuDeviceNone.Name = "mnuDeviceNone"
        Me.mnuDeviceNone.Size = New System.Drawing.Size(224, 22)
        Me.mnuDeviceNone.Text = "None"
        '
        'mnuConvertToIPEndpoint
        '
        Me.mnuConvertToIPEndpoint.Name = "mnuConvertToIPEndpoint"
        Me.mnuConvertToIPEndpoint.Size = New System.Drawing.Size(224, 22)
        Me.mnuConvertToIPEndpoint.Text = "Convert to IP Endpoint"
        '
        'mnuConvertToIPSoftphone
        '
        Me.mnuConvertToIPSoftphone.Name = "mnuConvertToIPSoftphone"
        Me.mnuConvertToIPSoftphone.Size = New System.Drawing.Size(224, 22)
        Me.mnuConvertToIPSoftphone.Text = "Convert to IP Softphone"
        '
        'mnuConvertToElderixIPEndpoint
        '
        Me.mnuConvertToElderixIPEndpoint.Name = "mnuConvertToElderixIPEndpoint"
        Me.mnuConvertToElderixIPEndpoint.Size = New System.Drawing.Size(224, 22)
        Me.mnuConvertToElderixIPEndpoint.Text = "Convert to Elderix IP Endpoint"
        '
        'mnuDEBUGDeviceShowKey
        '
        Me.mnuDEBUGDeviceShowKey.Name = "mnuDEBUGDeviceShowKey"
        Me.mnuDEBUGDeviceShowKey.Size = New System.Drawing.Size(224, 22)
        Me.mnuDEBUGDeviceShowKey.Text = "DEBUG Show Key"
        Me.mnuDEBUGDeviceShowKey.Visible = False
        '
        'mnuModifyModule
        '
        Me.mnuModifyModule.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUninstalled, Me.mnuConvertT1MToT1M2, Me.mnuConvertLS4ToLS2, Me.mnuConvertLS2ToLS4, Me.mnuConvertT1M2ToT1M, Me.mnuDEBUGModifyModuleShowKey})
        Me.mnuModifyModule.Name = "mnuModifyModule"
        Me.mnuModifyModule.Size = New System.Drawing.Size(190, 136)
        Me.mnuModifyModule.Text = "Modify Module"
        '
        'mnuUninstalled
        '
        Me.mnuUninstalled.Name = "mnuUninstalled"
        Me.mnuUninstalled.Size = New System.Drawing.Size(189, 22)
        Me.mnuUninstalled.Text = STR_UNINSTALLED
        '
        'mnuConvertT1MToT1M2
        '
        Me.mnuConvertT1MToT1M2.Name = "mnuConvertT1MToT1M2"
        Me.mnuConvertT1MToT1M2.Size = New System.Drawing.Size(189, 22)
        Me.mnuConvertT1MToT1M2.Text = "Dual T1/E1/PRI"
        '
        'mnuConvertLS4ToLS2
        '
        Me.mnuConvertLS4ToLS2.Name = "mnuConvertLS4ToLS2"
        Me.mnuConvertLS4ToLS2.Size = New System.Drawing.Size(189, 22)
        Me.mnuConvertLS4ToLS2.Text = "Loop Start Module - 2"
        '
        'mnuConvertLS2ToLS4
        '
        Me.mnuConvertLS2ToLS4.Name = "mnuConvertLS2ToLS4"
        Me.mnuConvertLS2ToLS4.Size = New System.Drawing.Size(189, 22)
        Me.mnuConvertLS2ToLS4.Text = "Loop Start Module - 4"
        '
        'mnuConvertT1M2ToT1M
        '
        Me.mnuConvertT1M2ToT1M.Name = "mnuConvertT1M2ToT1M"
        Me.mnuConvertT1M2ToT1M.Size = New System.Drawing.Size(189, 22)
        Me.mnuConvertT1M2ToT1M.Text = "T1/E1/PRI"
        '
        'mnuDEBUGModifyModuleShowKey
        '
        Me.mnuDEBUGModifyModuleShowKey.Name = "mnuDEBUGModifyModuleShowKey"
        Me.mnuDEBUGModifyModuleShowKey.Size = New System.Drawing.Size(189, 22)
        Me.mnuDEBUGModifyModuleShowKey.Text = "DEBUG Show Key"
        Me.mnuDEBUGModifyModuleShowKey.Visible = False
        '
        'mnuInstallModule
        '
        Me.mnuInstallModule.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBasicRateModuleS, Me.mnuDigitalDesktopModule16, Me.mnuDualT1E1PRIModule, Me.mnuE1PRIModule, Me.mnuLoopStartModule2, Me.mnuLoopStartModule4, Me.mnuSingleLineModule4, Me.mnuT1Module, Me.mnuT1E1PRIModule, Me.mnuT1PRIModule, Me.mnuDEBUGInstallModuleShowKey})
        Me.mnuInstallModule.Name = "mnuInstallModule"
        Me.mnuInstallModule.Size = New System.Drawing.Size(222, 246)
        Me.mnuInstallModule.Text = "Install Module"
        '
        'mnuBasicRateModuleS
        '
        Me.mnuBasicRateModuleS.Name = "mnuBasicRateModuleS"
        Me.mnuBasicRateModuleS.Size = New System.Drawing.Size(221, 22)
        Me.mnuBasicRateModuleS.Text = "Basic Rate Module - 2"
        '
        'mnuDigitalDesktopModule16
        '
        Me.mnuDigitalDesktopModule16.Name = "mnuDigitalDesktopModule16"
        Me.mnuDigitalDesktopModule16.Size = New System.Drawing.Size(221, 22)
        Me.mnuDigitalDesktopModule16.Text = "Digital Desktop Module - 16"
        Me.mnuDigitalDesktopModule16.Visible = False
        '
        'mnuDualT1E1PRIModule
        '
        Me.mnuDualT1E1PRIModule.Name = "mnuDualT1E1PRIModule"
        Me.mnuDualT1E1PRIModule.Size = New System.Drawing.Size(221, 22)
        Me.mnuDualT1E1PRIModule.Text = "Dual T1/E1/PRI Module"
        Me.mnuDualT1E1PRIModule.Visible = False
        '
        'mnuE1PRIModule
        '
        Me.mnuE1PRIModule.Name = "mnuE1PRIModule"
        Me.mnuE1PRIModule.Size = New System.Drawing.Size(221, 22)
        Me.mnuE1PRIModule.Text = "E1/PRI Module"
        '
        'mnuLoopStartModule2
        '
        Me.mnuLoopStartModule2.Name = "mnuLoopStartModule2"
        Me.mnuLoopStartModule2.Size = New System.Drawing.Size(221, 22)
        Me.mnuLoopStartModule2.Text = "Loop Start Module - 2"
        '
        'mnuLoopStartModule4
        '
        Me.mnuLoopStartModule4.Name = "mnuLoopStartModule4"
        Me.mnuLoopStartModule4.Size = New System.Drawing.Size(221, 22)
        Me.mnuLoopStartModule4.Text = "Loop Start Module - 4"
        '
        'mnuSingleLineModule4
        '
        Me.mnuSingleLineModule4.Name = "mnuSingleLineModule4"
        Me.mnuSingleLineModule4.Size = New System.Drawing.Size(221, 22)
        Me.mnuSingleLineModule4.Text = "Single Line Module - 4"
        '
        'mnuT1Module
        '
        Me.mnuT1Module.Name = "mnuT1Module"
        Me.mnuT1Module.Size = New System.Drawing.Size(221, 22)
        Me.mnuT1Module.Text = "T1 Module"
        '
        'mnuT1E1PRIModule
        '
        Me.mnuT1E1PRIModule.Name = "mnuT1E1PRIModule"
        Me.mnuT1E1PRIModule.Size = New System.Drawing.Size(221, 22)
        Me.mnuT1E1PRIModule.Text = "T1/E1/PRI Module"
        Me.mnuT1E1PRIModule.Visible = False
        '
        'mnuT1PRIModule
        '
        Me.mnuT1PRIModule.Name = "mnuT1PRIModule"
        Me.mnuT1PRIModule.Size = New System.Drawing.Size(221, 22)
        Me.mnuT1PRIModule.Text = "T1/PRI Module"
        '
        'mnuDEBUGInstallModuleShowKey
        '
        Me.mnuDEBUGInstallModuleShowKey.Name = "mnuDEBUGInstallModuleShowKey"
        Me.mnuDEBUGInstallModuleShowKey.Size = New System.Drawing.Size(221, 22)
        Me.mnuDEBUGInstallModuleShowKey.Text = "DEBUG Show Key"
        Me.mnuDEBUGInstallModuleShowKey.Visible = False
        '
        'mnuInstallDEIModule
        '
        Me.mnuInstallDEIModule.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDigitalEndpointModule16, Me.mnuSingleLineModule8, Me.mnuDEBUGInstallDEIShowKey})
        Me.mnuInstallDEIModule.Name = "mnuInstallDEIModule"
        Me.mnuInstallDEIModule.Size = New System.Drawing.Size(227, 70)
        Me.mnuInstallDEIModule.Text = "Install DEI Module"
        '
        'mnuDigitalEndpointModule16
        '
        Me.mnuDigitalEndpointModule16.Name = "mnuDigitalEndpointModule16"
        Me.mnuDigitalEndpointModule16.Size = New System.Drawing.Size(226, 22)
        Me.mnuDigitalEndpointModule16.Text = "Digital Endpoint Module - 16"
        '
        'mnuSingleLineModule8
        '
        Me.mnuSingleLineModule8.Name = "mnuSingleLineModule8"
        Me.mnuSingleLineModule8.Size = New System.Drawing.Size(226, 22)
        Me.mnuSingleLineModule8.Text = "Single Line Module - 8"
        '
        'mnuDEBUGInstallDEIShowKey
        '
        Me.mnuDEBUGInstallDEIShowKey.Name = "mnuDEBUGInstallDEIShowKey"
        Me.mnuDEBUGInstallDEIShowKey.Size = New System.Drawing.Size(226, 22)
        Me.mnuDEBUGInstallDEIShowKey.Text = "DEBUG Show Key"
        Me.mnuDEBUGInstallDEIShowKey.Visible = False
        '
        'mnuInstallPort
        '
        Me.mnuInstallPort.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuT1, Me.mnuT1PRI, Me.mnuE1PRI, Me.mnuDEBUGInstallPortShowKey})
        Me.mnuInstallPort.Name = "mnuInstallPort"
        Me.mnuInstallPort.Size = New System.Drawing.Size(166, 92)
        Me.mnuInstallPort.Text = "Install Port"
        '
        'mnuT1
        '
        Me.mnuT1.Name = "mnuT1"
        Me.mnuT1.Size = New System.Drawing.Size(165, 22)
        Me.mnuT1.Text = STR_T1
        '
        'mnuT1PRI
        '
        Me.mnuT1PRI.Name = "mnuT1PRI"
        Me.mnuT1PRI.Size = New System.Drawing.Size(165, 22)
        Me.mnuT1PRI.Text = "T1/PRI"
        '
        'mnuE1PRI
        '
        Me.mnuE1PRI.Name = "mnuE1PRI"
        Me.mnuE1PRI.Size = New System.Drawing.Size(165, 22)
        Me.mnuE1PRI.Text = "E1/PRI"
        '
        'mnuDEBUGInstallPortShowKey
        '
        Me.mnuDEBUGInstallPortShowKey.Name = "mnuDEBUGInstallPortShowKey"
        Me.mnuDEBUGInstallPortShowKey.Size = New System.Drawing.Size(165, 22)
        Me.mnuDEBUGInstallPortShowKey.Text = "DEBUG Show Key"
        Me.mnuDEBUGInstallPortShowKey.Visible = False
        '
        'mnuModifyPort
        '
        Me.mnuModifyPort.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPortNone, Me.mnuDEBUGModifyPortShowKey})
        Me.mnuModifyPort.Name = "mnuModifyPort"
        Me.mnuModifyPort.Size = New System.Drawing.Size(166, 48)
        Me.mnuModifyPort.Text = "Modify Port"
        '
        'mnuPortNone
        '
        Me.mnuPortNone.Name = "mnuPortNone"
        Me.mnuPortNone.Size = New System.Drawing.Size(165, 22)
        Me.mnuPortNone.Text = "None"
        '
        'mnuDEBUGModifyPortShowKey
        '
        Me.mnuDEBUGModifyPortShowKey.Name = "mnuDEBUGModifyPortShowKey"
        Me.mnuDEBUGModifyPortShowKey.Size = New System.Drawing.Size(165, 22)
        Me.mnuDEBUGModifyPortShowKey.Text = "DEBUG Show Key"
        Me.mnuDEBUGModifyPortShowKey.Visible = False
        '
        'tvExcluded
        '
        Me.tvExcluded.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvExcluded.ImageIndex = 0
        Me.tvExcluded.ImageList = Me.imgList
        Me.tvExcluded.Indent = 36
        Me.tvExcluded.Location = New System.Drawing.Point(56, 344)
        Me.tvExcluded.Name = "tvExcluded"
        Me.tvExcluded.SelectedImageIndex = 0
        Me.tvExcluded.Size = New System.Drawing.Size(329, 121)
        Me.tvExcluded.Sorted = True
        Me.tvExcluded.TabIndex = 8
        Me.tvExcluded.Visible = False
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.imgList.Images.SetKeyName(0, "")
        Me.imgList.Images.SetKeyName(1, "")
        Me.imgList.Images.SetKeyName(2, "")
        Me.imgList.Images.SetKeyName(3, "")
        Me.imgList.Images.SetKeyName(4, "")
        Me.imgList.Images.SetKeyName(5, "")
        Me.imgList.Images.SetKeyName(6, "")
        Me.imgList.Images.SetKeyName(7, "")
        Me.imgList.Images.SetKeyName(8, "")
        Me.imgList.Images.SetKeyName(9, "")
        Me.imgList.Images.SetKeyName(10, "")
        Me.imgList.Images.SetKeyName(11, "")
        Me.imgList.Images.SetKeyName(12, "")
        Me.imgList.Images.SetKeyName(13, "")
        Me.imgList.Images.SetKeyName(14, "")
        Me.imgList.Images.SetKeyName(15, "")
        Me.imgList.Images.SetKeyName(16, "")
        Me.imgList.Images.SetKeyName(17, "")
        Me.imgList.Images.SetKeyName(18, "")
        Me.imgList.Images.SetKeyName(19, "")
        Me.imgList.Images.SetKeyName(20, "")
        Me.imgList.Images.SetKeyName(21, "")
        Me.imgList.Images.SetKeyName(22, "")
        Me.imgList.Images.SetKeyName(23, "")
        Me.imgList.Images.SetKeyName(24, "")
        Me.imgList.Images.SetKeyName(25, "")
        Me.imgList.Images.SetKeyName(26, "")
        Me.imgList.Images.SetKeyName(27, STR_UNINSTALLED)
        Me.imgList.Images.SetKeyName(28, "")
        Me.imgList.Images.SetKeyName(29, "")
        '
        'btnFinish
        '
        Me.btnFinish.BackColor = System.Drawing.SystemColors.Control
        Me.btnFinish.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnFinish.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFinish.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnFinish.Location = New System.Drawing.Point(616, 503)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnFinish.Size = New System.Drawing.Size(81, 25)
        Me.btnFinish.TabIndex = 7
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.UseVisualStyleBackColor = False
        '
        'tmrElderixScroll
        '
        Me.tmrElderixScroll.Interval = 500
        '
        'tmrHover
        '
        Me.tmrHover.Interval = 1000
        '
        'tmrIT5KScroll
        '
        Me.tmrIT5KScroll.Interval = 500
        '
        'btnClear
        '
        Me.btnClear.BackColor = System.Drawing.SystemColors.Control
        Me.btnClear.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnClear.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClear.Location = New System.Drawing.Point(528, 503)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnClear.Size = New System.Drawing.Size(81, 25)
        Me.btnClear.TabIndex = 3
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(704, 503)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(81, 25)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.SystemColors.Control
        Me.btnHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnHelp.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnHelp.Location = New System.Drawing.Point(8, 503)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnHelp.Size = New System.Drawing.Size(81, 25)
        Me.btnHelp.TabIndex = 4
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'tvElderix
        '
        Me.tvElderix.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvElderix.ImageIndex = 0
        Me.tvElderix.ImageList = Me.imgList
        Me.tvElderix.Indent = 36
        Me.tvElderix.Location = New System.Drawing.Point(0, 44)
        Me.tvElderix.Name = "tvElderix"
        Me.tvElderix.SelectedImageIndex = 0
        Me.tvElderix.Size = New System.Drawing.Size(394, 434)
        Me.tvElderix.Sorted = True
        Me.tvElderix.TabIndex = 0
        '
        'tvIT5K
        '
        Me.tvIT5K.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvIT5K.ImageIndex = 0
        Me.tvIT5K.ImageList = Me.imgList
        Me.tvIT5K.Indent = 36
        Me.tvIT5K.Location = New System.Drawing.Point(396, 44)
        Me.tvIT5K.Name = "tvIT5K"
        Me.tvIT5K.SelectedImageIndex = 0
        Me.tvIT5K.Size = New System.Drawing.Size(394, 434)
        Me.tvIT5K.TabIndex = 1
        '
        'lblInformation
        '
        Me.lblInformation.BackColor = System.Drawing.SystemColors.Control
        Me.lblInformation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInformation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInformation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInformation.Location = New System.Drawing.Point(0, 24)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInformation.Size = New System.Drawing.Size(793, 20)
        Me.lblInformation.TabIndex = 6
        Me.lblInformation.Text = " Drag/drop cards and devices as desired to configure the 5000 CP"
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(0, 477)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(793, 20)
        Me.lblStatus.TabIndex = 5
        Me.lblStatus.Text = " Ready"
        '
        'lblDebug
        '
        Me.lblDebug.AutoSize = True
        Me.lblDebug.Location = New System.Drawing.Point(580, 483)
        Me.lblDebug.Name = "lblDebug"
        Me.lblDebug.Size = New System.Drawing.Size(0, 14)
        Me.lblDebug.TabIndex = 9
        '
        'frConfigure
        '
        Me.AcceptButton = Me.btnFinish
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(792, 533)
        Me.Controls.Add(Me.lblDebug)
        Me.Controls.Add(Me.tvExcluded)
        Me.Controls.Add(Me.btnFinish)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.tvElderix)
        Me.Controls.Add(Me.tvIT5K)
        Me.Controls.Add(Me.lblInformation)
        Me.Controls.Add(Me.lblStatus)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(185, 251)
        Me.Name = "frConfigure"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Elderix to 5000 CP Conversion"
        Me.mnuDevice.ResumeLayout(False)
        Me.mnuModifyModule.ResumeLayout(False)
        Me.mnuInstallModule.ResumeLayout(False)
        Me.mnuInstallDEIModule.ResumeLayout(False)
        Me.mnuInstallPort.ResumeLayout(False)
        Me.mnuModifyPort.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
