' Declares the state of a Windows Forms window that works on a tree of modules and devices:
' context-menu items for converting and changing modules, label and key strings for tree nodes,
' references to group nodes, drag-and-drop and selection tracking, and layout offsets. The
' constructor keeps IsInitializing true while InitializeComponent builds the controls and clears
' it afterwards. Dispose releases the components container only when disposing managed resources
' and the container exists, then always passes the call on to the base Form.
Imports System.Runtime.ExceptionServices
Imports System.Security

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frConfigure
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' WithEvents lets methods with Handles clauses on these menu items receive their events, and
    ''' assigning a new item to a field moves those handlers onto the new item.
    ''' </summary>
    Public WithEvents mnuDeviceNone As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertToIPEndpoint As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertToIPSoftphone As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertToElderixIPEndpoint As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDEBUGDeviceShowKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuUninstalled As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertT1MToT1M2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertLS4ToLS2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertLS2ToLS4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConvertT1M2ToT1M As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDEBUGModifyModuleShowKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuModifyModule As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuBasicRateModuleS As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDigitalDesktopModule16 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDualT1E1PRIModule As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuE1PRIModule As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLoopStartModule2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLoopStartModule4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSingleLineModule4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuT1Module As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuT1E1PRIModule As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuT1PRIModule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrDoubleClick As System.Windows.Forms.Timer

    Public Const CONVERSION_HELP_FILE As String = "..\\System Admin and Diag\\help\\sa&d\\5000_cp_backup_utility.htm"
    
    Private Const STR_UNINSTALLED As String = "Uninstalled"
    Private Const STR_DIGITAL As String = "Digital"
    Private Const STR_BRS As String = "Basic Rate"
    Private Const STR_PRI As String = "PRI"
    Private Const STR_PRIMARY As String = "Primary"
    Private Const STR_SL As String = "Single Line"
    Private Const STR_LOOP As String = "Loop Start"
    Private Const STR_PORTS As String = "Ports"
    Private Const STR_KEYSET As String = "Keyset"
    Private Const STR_T1 As String = "T1"
    Private Const STR_E1 As String = "E1"
    Private Const STR_DID As String = "DID"
    Private Const STR_IP_DEVICES As String = "IP Devices"
    ''' <summary>
    ''' The trailing space lets it be joined straight onto another word, so STR_IP &amp; STR_STATION
    ''' gives "IP Station" with no separator added.
    ''' </summary>
    Private Const STR_IP As String = "IP "
    Private Const STR_STATION As String = "Station"
    Private Const STR_TRUNK As String = "Trunk"

    ''' <summary>
    ''' This is the Win32 ShowWindow value that shows a window at its normal size and position.
    ''' </summary>
    Private Const SW_SHOWNORMAL As Short = 1

    Private Const KEY_EXCLUDED As String = "AGExcluded"
    Private Const KEY_UNSUPPORTED As String = "AGUnsupported"
    Private Const KEY_UNUSED_IP_DEVICES As String = "AGUnusedIP"
    Private Const KEY_IT5K As String = "IIIT5K"

    Private Const KEY_IP_DEVICES As String = "CB07"
    Private Const KEY_CPU_DEVICES As String = "CB08"
    Private Const KEY_LOOP_START_PORTS As String = "CB10"
    Private Const KEY_SINGLE_LINE_PORTS As String = "CB11"
    Private Const STR_EXCLUDED_STRING As String = "Excluded"

    Private Const STR_EXCLUDED As String = "Excluded Cards/Devices"
    Private Const STR_UNUSED_IP_DEVICES As String = "Unused IP Devices"
    Private Const STR_UNSUPPORTED As String = "Unsupported Cards/Devices"

    ''' <summary>
    ''' The three conversion results are distinct Short values, so a caller can tell an abort (-1)
    ''' apart from a failure (0) and from success (1).
    ''' </summary>
    Private Const CONVERT_ABORTED As Short = -1
    Private Const CONVERT_FAILED As Short = 0
    Private Const CONVERT_SUCCESS As Short = 1

    Public m_nodElderix As System.Windows.Forms.TreeNode
    Public m_nodIT5K As System.Windows.Forms.TreeNode

    Public m_nodExcluded As System.Windows.Forms.TreeNode
    Public m_nodUnsupported As System.Windows.Forms.TreeNode
    Public m_nodUnusedIP As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' Drag state lives in single form fields, so only one drag can be tracked at a time.
    ''' </summary>
    Private m_bInDrag As Boolean
    Private m_oDragNode As System.Windows.Forms.TreeNode
    Private m_oClickedSelectedNode As System.Windows.Forms.TreeNode
    Private m_oNodeJustClicked As System.Windows.Forms.TreeNode

    Private m_nodIPDevices As System.Windows.Forms.TreeNode
    Private m_nodHover As System.Windows.Forms.TreeNode
    Private m_bDraggingElderix As Boolean
    Private m_bDraggingBoard As Boolean
    Private m_bDroppingOnIPDevices As Boolean
    Private m_nScrollDir As Short
    Private m_nodContext As System.Windows.Forms.TreeNode

    Private m_nodDestinationIT5K As System.Windows.Forms.TreeNode
    Private m_nodDestinationElderix As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' A VB array declared with bound 30 has 31 elements, indexed 0 through 30.
    ''' </summary>
    Private m_arrnImages(30) As Short
    Private m_nSLM4Modules As Short
    Private m_strLocalNodeNumber As String
    Private m_strNextMultiDevicePortKey As String

    ' Properties to work with sizing
    Private m_nTreeOffsetBetween As Short
    Private m_nTreeOffsetWidth As Short
    Private m_nTreeOffsetHeight As Short
    Private m_nButtonOffsetFromBottom As Short
    Private m_nButtonClearOffsetFromRight As Short
    Private m_nButtonFinishOffsetFromRight As Short
    Private m_nButtonCancelOffsetFromRight As Short
    Private m_nLabelOffsetWidth As Short
    Private m_nLabelStatusOffsetFromBottom As Short

    ' Initialize variables we use for keeping track of selection
    Private Const SELECTION_CLEAR As Short = 0
    ''' <summary>
    ''' Together with SELECTION_CLEAR these name three selection modes: clear is 0, set is 1 and
    ''' toggle is 2.
    ''' </summary>
    Private Const SELECTION_SET As Short = 1
    Private Const SELECTION_TOGGLE As Short = 2

    ''' <summary>
    ''' The field initializer runs right after MyBase.New, so this collection already exists while
    ''' InitializeComponent runs. A VB Collection is 1-based, and adding a key that is already
    ''' present raises an error.
    ''' </summary>
    Private m_colSelected As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    Private m_nodLastSelectedItem As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' The constructor sets this to True again before InitializeComponent, so it holds True for the
    ''' whole of that call whatever the initializer says.
    ''' </summary>
    Private IsInitializing As Boolean = True

    Private bDoubleClick As Boolean
    Private m_nodForDoubleClick As System.Windows.Forms.TreeNode

    ''' <summary>
    ''' Without WithEvents, Handles clauses cannot bind to this menu, so any handlers for it have to
    ''' be attached with AddHandler.
    ''' </summary>
    Private mnuContext As ContextMenuStrip

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' MyBase.New must be the first statement; the field initializers above run after it and
        ' before the rest of this body.
        MyBase.New()
        IsInitializing = True
        InitializeComponent()
        IsInitializing = False
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' AndAlso short-circuits, so Dispose is never called on a container that is Nothing, and
        ' nothing is disposed when the finalizer path passes False.
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in both cases, so the Form still releases its own resources when
        ' there is no container.
        MyBase.Dispose(Disposing)
    End Sub

End Class
