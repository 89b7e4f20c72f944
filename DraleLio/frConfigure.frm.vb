' Helpers for a configuration form's device tree. They move a dragged device node onto a target
' slot, drive auto-scrolling during a drag, test which devices may become IP devices, pick icons
' from node text, clear excluded devices and fill a port with empty numbered slots. Node roles are
' carried by Name prefixes such as "I", "IM", "ND" and "AB". Node text holds a fixed-width address
' prefix followed by the device description, so most methods parse by character position. A move
' overwrites the drop node in place and removes the dragged node last, after its text, name and
' index have been read.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frConfigure
	Inherits System.Windows.Forms.Form

	Private Sub MoveDeviceIntoIT5K(ByVal nodDrag As System.Windows.Forms.TreeNode, ByRef nodDrop As System.Windows.Forms.TreeNode)
		Dim strDeviceName As String
		Dim strTag As String
		Dim strName As String
		Dim nPosChan As Short
		Dim nIndex As Short
		Dim nInStr As Short
		Dim nodParent As System.Windows.Forms.TreeNode
		
		nodParent = nodDrag.Parent
		
		' GetHardwareAddressChars gives the number of leading address characters in the dragged
		' text; only the description after them is kept, behind the drop slot's own address prefix
		' of 2, 11 or 8 characters depending on the drop parent.
		nIndex = GetHardwareAddressChars(nodDrag.Text)
		If IsLSOrSLPorts(nodDrop.Parent.Text) Then
			strDeviceName = VB.Left(nodDrop.Text, 2) & VB.Right(nodDrag.Text, Len(nodDrag.Text) - nIndex)
		ElseIf IsT1E1ModuleOrPort(nodDrop.Parent.Text) Then 
			strDeviceName = VB.Left(nodDrop.Text, 11) & VB.Right(nodDrag.Text, Len(nodDrag.Text) - nIndex)
		Else
			strDeviceName = VB.Left(nodDrop.Text, 8) & VB.Right(nodDrag.Text, Len(nodDrag.Text) - nIndex)
		End If
		
		nPosChan = nodDrag.ImageIndex
		strTag = nodDrag.Text
		' The new key replaces the first character of the dragged key with "I", so "D0101" becomes
		' "I0101".
		strName = "I" & VB.Right(nodDrag.Name, Len(nodDrag.Name) - 1)
		
		nInStr = InStr(strDeviceName, STR_KEYSET)
		If nInStr > 0 Then
			' The splice keeps the text before the match, then the substitute, then the characters
			' after the match: for "abcXYZde" with a match of "XYZ" at position 4, Right takes 8 -
			' 4 - 3 + 1 = 2 characters, "de".
			strDeviceName = VB.Left(strDeviceName, nInStr - 1) & m_strDigitalEndpointText & VB.Right(strDeviceName, Len(strDeviceName) - nInStr - Len(STR_KEYSET) + 1)
			nInStr = InStr(strDeviceName, "/DPM")
			If nInStr > 0 Then
				strDeviceName = VB.Left(strDeviceName, nInStr - 1) & "/MDPM" & VB.Right(strDeviceName, Len(strDeviceName) - nInStr - Len("/DPM") + 1)
			End If
		Else
			nInStr = InStr(strDeviceName, "Single-Port LSA")
			If nInStr > 0 Then
				strDeviceName = VB.Left(strDeviceName, nInStr - 1) & STR_LOOP & VB.Right(strDeviceName, Len(strDeviceName) - nInStr - Len("Single-Port LSA") + 1)
				' A renamed loop device is given image 10 instead of keeping the dragged node's
				' image.
				nPosChan = 10
			Else
				ChangeDeviceNameIfNeededAsString(strDeviceName, nodDrop.Parent.Text)
			End If
		End If
		
		nodDrop.Name = strName
		nodDrop.Text = strDeviceName
		nodDrop.Tag = strTag
		nodDrop.ImageIndex = nPosChan
		nodDrop.SelectedImageIndex = nPosChan
		
		' The source is removed through the parent captured before the drop node was rewritten,
		' using the dragged node's current index.
		nodParent.Nodes.RemoveAt(nodDrag.Index)
	End Sub
	
	''' <summary>
	''' One dragged node describes two keysets as two "  x" segments; a first call copies the
	''' segment between the markers and leaves the source in place, while a second call copies the
	''' tail from the second marker on, moves its port entry to a fresh key and deletes the source.
	''' </summary>
	Private Sub MoveDualAnalogKeysetIntoIT5K(ByRef nodDrag As Object, ByRef nodDrop As Object, ByRef bFirstKeyset As Boolean)
		Dim strName As String
		Dim strDeviceName As String
		Dim nPort As Short
		Dim nInStr1, nInStr2 As Short
		
		nInStr1 = InStr(nodDrag.Text, "  x")
		nInStr2 = InStr(nInStr1 + 1, nodDrag.Text, "  x")
		If bFirstKeyset Then
			strDeviceName = VB.Left(nodDrop.Text, 8) & "  " & m_strDigitalEndpointText & Mid(nodDrag.Text, nInStr1, nInStr2 - nInStr1)
		Else 
			strDeviceName = VB.Left(nodDrop.Text, 8) & "  " & m_strDigitalEndpointText & VB.Right(nodDrag.Text, Len(nodDrag.Text) - nInStr2 + 1)
		End If
		
		If bFirstKeyset Then
			strName = "I" & VB.Right(nodDrag.Name, Len(nodDrag.Name) - 1)
		Else 
			' The characters after the two-letter key prefix are the port number used to index
			' m_arrMultiDevicePorts.
			nPort = VB.Right(nodDrag.Name, Len(nodDrag.Name) - 2)
			m_arrMultiDevicePorts(CInt(m_strNextMultiDevicePortKey), 1) = m_arrMultiDevicePorts(nPort, 1)
			' The column-1 value moves from the old port row to the row for the next key, and the
			' old row is zeroed so the value exists in one row only.
			m_arrMultiDevicePorts(nPort, 1) = 0
			strName = "IM" & m_strNextMultiDevicePortKey
			' With Option Strict Off the string key is converted to a number, incremented and
			' stored back as text.
			m_strNextMultiDevicePortKey = m_strNextMultiDevicePortKey + 1
		End If
		
		nodDrop.Name = strName
		nodDrop.Text = strDeviceName
		nodDrop.Tag = nodDrag.Text
		nodDrop.ImageIndex = nodDrag.ImageIndex
		nodDrop.SelectedImageIndex = nodDrag.ImageIndex
		
		If Not bFirstKeyset Then
			nodDrag.Parent.Nodes.RemoveAt(nodDrag.index)
		End If
	End Sub
	
	''' <summary>
	''' Y is measured from the top of a control of height nHeight; the top 10 pixels scroll up and
	''' the bottom 20 scroll down. Movement beyond the top edge, or into the last 10 pixels, selects
	''' the fast 100 ms interval: with nHeight 300, Y 285 gives 500 ms and Y 295 gives 100 ms.
	''' </summary>
	Private Sub HandleScroll(ByRef tmrTimer As System.Windows.Forms.Timer, ByRef nHeight As Short, ByRef Y As Single)
		
		If Y < 10 Then
			m_nScrollDir = -1
			tmrTimer.Enabled = True
			If Y < 0 Then
				tmrTimer.Interval = 100
			Else
				tmrTimer.Interval = 500
			End If
		ElseIf Y > nHeight - 20 Then 
			m_nScrollDir = 1
			tmrTimer.Enabled = True
			If Y > nHeight - 10 Then
				tmrTimer.Interval = 100
			Else
				tmrTimer.Interval = 500
			End If
		Else
			tmrTimer.Enabled = False
		End If
		
	End Sub
	
	Private Function AChildCanBeIP(ByRef nodBoard As Object) As Boolean
		Dim nodDevice As Object
		
		AChildCanBeIP = False
		If nodBoard.Nodes.Count > 0 Then
			nodDevice = nodBoard.FirstNode
			Do 
				' Children whose key marks them as empty are skipped.
				If ( Not IsNone(nodDevice.Name)) And DeviceCanBeIP(nodDevice) Then
					AChildCanBeIP = True
					Exit Do
				Else
					nodDevice = nodDevice.NextNode
				End If
			Loop While Not nodDevice Is Nothing
		End If
		
	End Function
	
	Private Function ASelectedItemCanBeIP() As Boolean
		Dim nodDevice As System.Windows.Forms.TreeNode
		
		ASelectedItemCanBeIP = False
		
		For	Each nodDevice In m_colSelected
			If ( Not IsNone(nodDevice.Name)) And DeviceCanBeIP(nodDevice) Then
				ASelectedItemCanBeIP = True
				Exit For
			End If
		Next nodDevice
		
	End Function
	
	Private Function MinimumIPDevicesRequiredForBoard(ByRef nodBoard As Object) As Short
		Dim nodPort As Object
		
		' Two is the default; one suffices once any port shows a keyset or digital device.
		MinimumIPDevicesRequiredForBoard = 2
		If nodBoard.Nodes.Count > 0 Then
			nodPort = nodBoard.FirstNode
			Do 
				If InStr(nodPort.Text, STR_KEYSET) > 0 Or InStr(nodPort.Text, STR_DIGITAL) > 0 Then
					MinimumIPDevicesRequiredForBoard = 1
					Exit Do
				End If
				nodPort = nodPort.NextNode
			Loop While Not nodPort Is Nothing
		End If
		
	End Function
	
	Private Function MinimumIPDevicesRequiredForSelectedGroup() As Short
		Dim nodPort As System.Windows.Forms.TreeNode
		Dim nNodeType As Short
		
		' Any selected IP-type node raises the minimum to 2; the loop keeps running, but the value
		' cannot fall back.
		MinimumIPDevicesRequiredForSelectedGroup = 1
		
		For	Each nodPort In m_colSelected
			nNodeType = GetDeviceNodeTypeFromText(nodPort.Text)
			Select Case nNodeType
				Case EnumDeviceNodeType.ntIPSingleLine, EnumDeviceNodeType.ntIPTelephone, EnumDeviceNodeType.ntIPSoftphone, EnumDeviceNodeType.ntTelephoneElderix
					MinimumIPDevicesRequiredForSelectedGroup = 2
			End Select
		Next nodPort
		
	End Function
	
	Private Function DeviceCanBeIP(ByRef nodDevice As Object) As Boolean
		' Text that does not begin with a digit also qualifies, but any text containing STR_DID is
		' rejected whatever else it contains.
		If (InStr(nodDevice.Text, STR_KEYSET) > 0 Or InStr(nodDevice.Text, STR_SL) > 0 Or InStr(nodDevice.Text, STR_DIGITAL) > 0 Or ( Not IsNumeric(VB.Left(nodDevice.Text, 1)))) And InStr(nodDevice.Text, STR_DID) = 0 Then
			
			DeviceCanBeIP = True
		Else
			DeviceCanBeIP = False
		End If
	End Function
	
	Private Function GetDeviceImage(ByRef strText As String) As Short
		' The first match wins, so the Elderix test must stay ahead of the plain "IP Endpoint"
		' test.
		If InStr(strText, "Elderix IP Endpoint") > 0 Or InStr(strText, "52xx/53xx") > 0 Then
			GetDeviceImage = 28
		ElseIf InStr(strText, "IP Phone") > 0 Or InStr(strText, "IP Endpoint") > 0 Or InStr(strText, "86xx") > 0 Or InStr(strText, "CallaTor IP Endpoint") > 0 Then 
			GetDeviceImage = 11
		ElseIf InStr(strText, STR_KEYSET) > 0 Or InStr(strText, STR_DIGITAL) > 0 Then 
			GetDeviceImage = 8
		ElseIf InStr(strText, "IP Single") > 0 Then 
			GetDeviceImage = 12
		ElseIf InStr(strText, STR_SL) > 0 Or InStr(strText, "OPX") > 0 Then 
			GetDeviceImage = 9
		ElseIf InStr(strText, "IP Softphone") > 0 Or InStr(strText, "CallaTor IP Softphone") > 0 Then 
			GetDeviceImage = 13
		ElseIf InStr(strText, "Page Port") > 0 Then 
			GetDeviceImage = 15
		ElseIf InStr(strText, "Modem") > 0 Then 
			GetDeviceImage = 16
		ElseIf InStr(strText, "IP Port") > 0 Then 
			GetDeviceImage = 2
		ElseIf InStr(strText, "Serial Port") > 0 Then 
			GetDeviceImage = 3
		Else
			GetDeviceImage = 10
		End If
	End Function
	
	Private Sub CleanupExcludedDevices()
		Dim nodDevice As Object
		Dim nodSysDevice As Object
		Dim nUnit As String
		Dim nodPrev As Object
		
		If m_nodExcluded.Nodes.Count > 0 Then
			nodDevice = m_nodExcluded.FirstNode
			Do 
				' The following sibling is saved before RemoveNodeFromElderix can detach
				' nodDevice, so the walk can continue from it.
				nodPrev = nodDevice.NextNode
				If IsDevice(nodDevice.Name) Then
					' Characters 4 to 5 of the text hold the unit, matched against an "AB"-keyed
					' node in the same excluded list.
					nUnit = Mid(nodDevice.Text, 4, 2)
					nodSysDevice = m_nodExcluded.FirstNode
					Do 
						If VB.Left(nodSysDevice.Name, 2) = "AB" And Mid(nodSysDevice.Text, 4, 2) = nUnit Then
							RemoveNodeFromElderix(nodDevice, nodSysDevice.Name)
							Exit Do
						End If
						nodSysDevice = nodSysDevice.NextNode
					Loop While Not nodSysDevice Is Nothing
				End If
				nodDevice = nodPrev
			Loop While Not nodDevice Is Nothing
		End If
		
	End Sub
	
	
	
	Private Sub PopulatePort(ByRef nodPort As System.Windows.Forms.TreeNode)
		Dim Item As Short
		Dim MaxChildren As Short
		Dim strDeviceName As String
		Dim strDeviceNumber As String
		
		MaxChildren = GetMaxChildrenPerPort(nodPort.Text)
		strDeviceName = VB.Left(nodPort.Text, 8) & "."
		' The key drops the first three characters of the 8-character prefix plus "."; Format "00"
		' pads the slot number, so slot 3 ends in "03".
		strDeviceNumber = "ND" & VB.Right(strDeviceName, Len(strDeviceName) - 3)
		
		For Item = 1 To MaxChildren
			nodPort.Nodes.Add(strDeviceNumber & VB.Format(Item, "00"), strDeviceName & VB.Format(Item, "00") & "  None", 29, 29)
		Next Item
		
	End Sub
End Class
