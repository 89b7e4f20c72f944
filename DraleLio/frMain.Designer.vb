<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frMain
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdAbort As System.Windows.Forms.Button
	Public WithEvents tmrStart As System.Windows.Forms.Timer
	Public WithEvents lblOpDescription As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdAbort = New System.Windows.Forms.Button()
        Me.tmrStart = New System.Windows.Forms.Timer(Me.components)
        Me.lblOpDescription = New System.Windows.Forms.Label()
        Me.pbOperation = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'cmdAbort
        '
        Me.cmdAbort.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAbort.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAbort.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAbort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAbort.Location = New System.Drawing.Point(266, 5)
        Me.cmdAbort.Name = "cmdAbort"
        Me.cmdAbort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAbort.Size = New System.Drawing.Size(64, 20)
        Me.cmdAbort.TabIndex = 2
        Me.cmdAbort.Text = "Cancel"
        Me.cmdAbort.UseVisualStyleBackColor = False
        '
        'tmrStart
        '
        Me.tmrStart.Interval = 250
        '
        'lblOpDescription
        '
        Me.lblOpDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblOpDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOpDescription.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOpDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOpDescription.Location = New System.Drawing.Point(5, 8)
        Me.lblOpDescription.Name = "lblOpDescription"
        Me.lblOpDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblOpDescription.Size = New System.Drawing.Size(265, 18)
        Me.lblOpDescription.TabIndex = 0
        Me.lblOpDescription.Text = "Initializing..."
        '
        'pbOperation
        '
        Me.pbOperation.Location = New System.Drawing.Point(5, 37)
        Me.pbOperation.Name = "pbOperation"
        Me.pbOperation.Size = New System.Drawing.Size(325, 17)
        Me.pbOperation.TabIndex = 3
        '
        'frMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(337, 63)
        Me.Controls.Add(Me.pbOperation)
        Me.Controls.Add(Me.cmdAbort)
        Me.Controls.Add(Me.lblOpDescription)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(2, 23)
        Me.MaximizeBox = False
        Me.Name = "frMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "5000 CP Data Migration"
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents pbOperation As System.Windows.Forms.ProgressBar
#End Region
End Class
