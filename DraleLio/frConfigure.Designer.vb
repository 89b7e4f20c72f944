Partial Class frConfigure
    Inherits System.Windows.Forms.Form

    Public WithEvents mnuDEBUGInstallModuleShowKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDevice As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuInstallModule As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuDigitalEndpointModule16 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSingleLineModule8 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDEBUGInstallDEIShowKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuInstallDEIModule As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuT1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuT1PRI As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuE1PRI As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDEBUGInstallPortShowKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuInstallPort As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPortNone As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDEBUGModifyPortShowKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuModifyPort As System.Windows.Forms.ContextMenuStrip
    Public WithEvents tvExcluded As System.Windows.Forms.TreeView
    Public WithEvents btnFinish As System.Windows.Forms.Button
    Public WithEvents imgList As System.Windows.Forms.ImageList
    Public WithEvents tmrElderixScroll As System.Windows.Forms.Timer
    Public WithEvents tmrHover As System.Windows.Forms.Timer
    Public WithEvents tmrIT5KScroll As System.Windows.Forms.Timer
    Public WithEvents btnClear As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents btnHelp As System.Windows.Forms.Button
    Public WithEvents tvElderix As System.Windows.Forms.TreeView
    Public WithEvents tvIT5K As System.Windows.Forms.TreeView
    Public WithEvents lblInformation As System.Windows.Forms.Label
    Public WithEvents lblStatus As System.Windows.Forms.Label
End Class
