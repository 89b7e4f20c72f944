Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form
#Region "Member Variables"

#End Region

	Private Declare Function ShellExecute Lib "shell32" Alias "ShellExecuteA" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr

	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click

		' The other end of the pipe is told to exit before the form closes.
		WriteToPipe("EXIT", "")
		Me.Close()
	End Sub


	Private Sub btnClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClear.Click

		If MsgBox("Are you sure that you want to clear all configuration changes?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), "Confirm Clear") = MsgBoxResult.No Then Exit Sub

		tvElderix.Nodes.Clear()
		tvExcluded.Nodes.Clear()
		tvIT5K.Nodes.Clear()
		m_nSLM4Modules = 0
		mnuSingleLineModule4.Enabled = True

		' Load is rerun by hand so that the emptied views are rebuilt from scratch.
		frConfigure_Load(Me, New System.EventArgs())
	End Sub


	Private Sub btnFinish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFinish.Click

		' A count of exactly 1 means the whole Elderix tree holds a single node, so there is
		' nothing to warn about or remove.
		If tvElderix.GetNodeCount(True) > 1 Then
			If MsgBox("Any cards and/or devices that remain in the Elderix view will not be transferred to your 5000 CP database. Would you like to continue with the conversion?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), "Confirm Conversion") = MsgBoxResult.No Then Exit Sub

			' Delete remaining cards from the Elderix view
			Do While m_nodElderix.GetNodeCount(False) > 0
				' Cards are removed from the top down and removal stops at the first node named
				' KEY_UNSUPPORTED, so that node and every node after it stay in the Elderix view.
				If m_nodElderix.FirstNode.Name = KEY_UNSUPPORTED Then
					Exit Do
				End If
				' Each pass must take FirstNode out of m_nodElderix, or this loop never ends.
				RemoveNodeFromElderix(m_nodElderix.FirstNode, KEY_EXCLUDED)
			Loop

			CleanupExcludedDevices()
		End If

		' Conversion Finished
		Me.Hide()
		' The form is only hidden, not closed.
		m_bConfigurationDone = True
	End Sub

	Private Sub btnHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnHelp.Click

		ShellExecute(IntPtr.Zero, vbNullString, CONVERSION_HELP_FILE, vbNullString, vbNullString, 1) 'SW_SHOWNORMAL
	End Sub


	Private Sub Form_DragOver(ByRef Source As System.Windows.Forms.Control, ByRef X As Single, ByRef Y As Single, ByRef State As Short)

		' Disable hover node clearing when no nodes are dragged over
		tmrHover.Enabled = False
		m_nodHover = Nothing

		' Disable scrolling if not draging or dragging over a TreeView
		tmrElderixScroll.Enabled = False
		tmrIT5KScroll.Enabled = False
	End Sub

End Class
