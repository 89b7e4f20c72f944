' Converts an Elderix-configured target database to the IT5K layout, using DAO recordsets and SQL
' on the shared m_dbTarget and following the board and device trees the user arranges on
' frConfigure. Analyze validates the data and shows that form. Convert has to run after it,
' because it reads the form's trees through m_frConfigure. Convert deletes the boards and devices
' listed in the Elderix and excluded trees and parks dual-T1 ports under temporary board IDs.
' ConvertBoardsAndDevices then retypes boards, places them in their slots and relocates devices
' and ports, after which board IDs above m_nMaxBoards are renumbered and the task objects run in
' order. The module-level m_bAbort flag is checked after most steps and ends the run early, while
' GetOperations estimates how many frMain.IncrementProgress steps the run takes.
Imports Microsoft.Office.Interop.Access

Friend Class ConvertElderixToIT5KClass

#Region "Module-level Variables"
	''' <summary>
	''' Task objects that Convert runs after the board work, in the order the constructor adds them;
	''' each is late-bound and must expose Convert and GetOperations.
	''' </summary>
	Private m_colAdditionalConversionTasks As New Collection
	''' <summary>
	''' Set by AdjustIPDevices when a device gets IPDevices and IPNetworkConfigurations rows;
	''' Convert then writes the MAC-address warning.
	''' </summary>
	Private m_bConvertedToIP As Boolean
	''' <summary>
	''' Created by Analyze; Convert, GetOperations and ConvertBoardsAndDevices read its trees and
	''' m_nodIT5K, so they need Analyze to have run first.
	''' </summary>
	Private m_frConfigure As frConfigure
#End Region

#Region "Constructor"
	''' <summary>
	''' The Add order here is the order in which Convert runs the tasks and GetOperations counts
	''' their steps.
	''' </summary>
	Public Sub New()
		m_colAdditionalConversionTasks.Add(New actExtListNames)
		m_colAdditionalConversionTasks.Add(New actLicense)
		m_colAdditionalConversionTasks.Add(New actVersion)
		m_colAdditionalConversionTasks.Add(New actEndpoints)
		m_colAdditionalConversionTasks.Add(New actHybridBalanceID)
		m_colAdditionalConversionTasks.Add(New actIPCallConfig)
		m_colAdditionalConversionTasks.Add(New actLineBuildOut)
		m_colAdditionalConversionTasks.Add(New actLSGSTimers)
		m_colAdditionalConversionTasks.Add(New actFlags)
		m_colAdditionalConversionTasks.Add(New actCPUDevices)
		m_colAdditionalConversionTasks.Add(New actReportTypes)
		m_colAdditionalConversionTasks.Add(New actVoiceMail)
		m_bConvertedToIP = False
	End Sub
#End Region

#Region "Public Methods"

	Public Sub Analyze()
		' Analyze the data for validity before doing anything.
		If Not MetaDatabase.Validate Then
			' Returns before m_frConfigure is created, so the caller should not go on to Convert
			' after a failed validation.
			m_bAbort = True
			Return
		End If

		' Cleared before the form is shown, so a True value left over from an earlier run cannot
		' end the wait loop below at once.
		m_bConfigurationDone = False

		' A new form on each call, so tree arrangements from an earlier Analyze are not carried
		' over.
		m_frConfigure = New frConfigure
		m_frConfigure.Show()
		frMain.Hide()

		' Keeps the message loop running so the configuration form stays responsive. Returns once
		' m_bConfigurationDone becomes True, which nothing in this method sets, or once the form is
		' disposed without closing events (Application.Exit after an unhandled error under Mono).
		While m_bConfigurationDone = False And Not m_frConfigure.IsDisposed
			System.Windows.Forms.Application.DoEvents()
		End While

	End Sub

	Public Sub Convert()
		' With HandleException returning True, Resume re-runs the statement that failed; otherwise
		' control leaves through ExitHere.
		On Error GoTo ErrorHandler

		Dim rstBoards As DAO.Recordset
		Dim rstBoardsInformation As DAO.Recordset
		Dim rstDevice As DAO.Recordset
		Dim nOrigBoardID As Short
		Dim nNewBoardID As Short
		Dim nT1BoardCount As Integer
		Dim objTask As Object
		Dim strMessage As String
		Dim strPortTable As String
		Dim qdfPort As DAO.QueryDef

		' Counted by walking to EOF, because for a DAO dynaset RecordCount only reflects the rows
		' visited so far.
		nT1BoardCount = 0
		rstBoards = m_dbTarget. _
		 OpenRecordset("SELECT * FROM [Boards] WHERE [type_id] = 845")
		While Not rstBoards.EOF
			nT1BoardCount = nT1BoardCount + 1
			rstBoards.MoveNext()
		End While
		rstBoards.Close()

		' Only exactly one type-845 board sets m_bSingleIPRC; with zero or two, the flag and
		' m_strIPConnExtension stay as they were.
		If nT1BoardCount = 1 Then
			m_bSingleIPRC = True
			' Takes the extension of the first type-695 device, the type that DeleteDevice handles
			' through the IPConnections table.
			rstDevice = m_dbTarget. _
			 OpenRecordset("SELECT * FROM [Devices] WHERE [device_type] = 695")
			If Not rstDevice.EOF Then
				m_strIPConnExtension = CStr(rstDevice.Fields("extension").Value)
			End If
			rstDevice.Close()
		End If

		' Delete all Elderix boards and devices.
		If m_frConfigure.tvElderix.GetNodeCount(True) > 2 Then
			' GetNodeCount(True) counts nodes at every depth including the root, so deletion runs
			' only when the tree holds at least three nodes; m_bAbort set during deletion ends
			' Convert.
			DeleteElderixBoardsAndDevices(m_frConfigure.tvElderix)
			If m_bAbort Then Exit Sub
		End If

		' Delete all Elderix boards and devices that aren't to be converted.
		If m_frConfigure.tvExcluded.GetNodeCount(True) > 2 Then
			DeleteElderixBoardsAndDevices(m_frConfigure.tvExcluded)
			If m_bAbort Then Exit Sub
		End If

		' Boards of types 253, 261, 491 and 483 are retyped to 262, and their port-1 rows are
		' parked under temporary board IDs counting down from 199, e.g. two such boards get 199
		' and 198. The matching "IP<id>" tree node is renamed to the parked ID, and
		' AdjustPortsOnBoard later reads it back from that name to move the rows to their final
		' board and port.
		If m_bDualT1 Then
			nNewBoardID = 199
			rstBoards = m_dbTarget. _
			 OpenRecordset("SELECT * FROM [Boards] WHERE [type_id] IN (253,261,491,483)")
			While Not rstBoards.EOF
				rstBoards.Edit()
				rstBoards.Fields("type_id").Value = CShort(262)
				rstBoards.Update()
				nOrigBoardID = CShort(rstBoards.Fields("board_id").Value)
				' The T1ISDNBoards row goes with the type change; ConvertBoardsAndDevices adds one
				' back for boards that end up typed 882, 1006 or 1007.
				DeleteBoardTableEntry("T1ISDNBoards", nOrigBoardID)
				' Reset board IDs (the board ID is part of the node name).
				m_frConfigure.m_nodIT5K.Nodes.Find("IP" & _
				 CStr(nOrigBoardID), True)(0).Name = "IP" & _
				 CStr(nNewBoardID)
				' Only rows on port 1 are moved; rows on any other port keep the original board
				' ID.
				AdjustPort("PortFolders", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("PortsErrorUpdate", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("PortsInfo", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("ISDNPorts", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("T1E1Ports", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("PRIPorts", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("T1CallType", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("T1DailyErrorCounts", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("T1HourlyErrorCounts", nOrigBoardID, 1, nNewBoardID, 1)
				AdjustPort("NodeTrunkGroups", nOrigBoardID, 1, nNewBoardID, 1)
				nNewBoardID = nNewBoardID - 1
				rstBoards.MoveNext()
			End While
			rstBoards.Close()
		End If

		' m_bAbort is checked again because fatal errors and cut-short loops inside
		' ConvertBoardsAndDevices leave it set.
		ConvertBoardsAndDevices()
		If m_bAbort Then Exit Sub

		' Now fix up board IDs.
		rstBoardsInformation = m_dbTarget. _
		 OpenRecordset("SELECT * FROM [Boards] WHERE [board_id] > " & CStr(m_nMaxBoards))
		' For each Boards row whose board_id exceeds m_nMaxBoards, the inner loop finds the lowest
		' ID from 1 to m_nMaxBoards that no Boards row uses, then moves that board's rows in
		' BoardsInformation, IPBoards, PhysicalDevices, T1ISDNBoards and the port tables to it.
		' Example: with m_nMaxBoards 32 and IDs 1 to 6 in use except 4, board 40 becomes board 4.
		' If every ID is taken, the row keeps its ID.
		While Not rstBoardsInformation.EOF
			For nNewBoardID = 1 To m_nMaxBoards
				rstBoards = m_dbTarget. _
				 OpenRecordset("SELECT * FROM [Boards] WHERE [board_id] = " & CStr(nNewBoardID))
				' EOF means no board has this ID yet, so it is free; otherwise the probe recordset
				' is closed at the bottom of the For and the next ID is tried.
				If rstBoards.EOF Then
					rstBoards.Close()
					m_dbTarget.Execute( _
					 "UPDATE [BoardsInformation] SET [board_id] = " & CStr(nNewBoardID) & _
					  " WHERE [board_id] = " & rstBoardsInformation.Fields("board_id").Value)
					m_dbTarget.Execute( _
					 "UPDATE [IPBoards] SET [board_id] = " & CStr(nNewBoardID) & _
					  " WHERE [board_id] = " & rstBoardsInformation.Fields("board_id").Value)
					m_dbTarget.Execute( _
					 "UPDATE [PhysicalDevices] SET [board_id] = " & CStr(nNewBoardID) & _
					  " WHERE [board_id] = " & rstBoardsInformation.Fields("board_id").Value)
					m_dbTarget.Execute( _
					 "UPDATE [T1ISDNBoards] SET [board_id] = " & CStr(nNewBoardID) & _
					  " WHERE [board_id] = " & rstBoardsInformation.Fields("board_id").Value)
					For Each strPortTable In New String() {"PortFolders", "PortsErrorUpdate", "PortsInfo", "ISDNPorts", _
					 "T1E1Ports", "PRIPorts", "T1CallType", "T1DailyErrorCounts", "T1HourlyErrorCounts", "NodeTrunkGroups"}
						' The port tables are updated through a temporary QueryDef (empty name, so
						' not saved) that declares both IDs as Short, unlike the concatenated
						' updates above.
						qdfPort = m_dbTarget.CreateQueryDef("", "PARAMETERS pNewBoardID Short, pOldBoardID Short; " & _
						 "UPDATE [" & strPortTable & "] SET [board_id] = pNewBoardID WHERE [board_id] = pOldBoardID")
						qdfPort.Parameters("pNewBoardID").Value = nNewBoardID
						qdfPort.Parameters("pOldBoardID").Value = rstBoardsInformation.Fields("board_id").Value
						qdfPort.Execute()
						qdfPort.Close()
					Next
					' The Boards row is renumbered last because the UPDATE statements above
					' find their rows by its current board_id.
					rstBoardsInformation.Edit()
					rstBoardsInformation.Fields("board_id").Value = nNewBoardID
					rstBoardsInformation.Update()
					' Exit For ends the search once the row is renumbered; without it, the next
					' free ID would also match and move the same board again.
					Exit For
				End If
				rstBoards.Close()
			Next
			rstBoardsInformation.MoveNext()
		End While
		rstBoardsInformation.Close()

		' An empty m_strLogFile means no logging, and every log write in this class is guarded by
		' that test.
		If m_strLogFile <> "" Then
			m_ioLogFile.WriteLine(vbCrLf & "Additional Changes")
		End If

		For Each objTask In m_colAdditionalConversionTasks
			' Each task's Convert works on the same shared database after the board work; the
			' first task that sets m_bAbort stops the rest.
			objTask.Convert()
			If m_bAbort Then Exit Sub
		Next

		' Only AdjustIPDevices sets this flag, so the warning appears only when at least one
		' device received IP rows.
		If m_bConvertedToIP Then
			WriteWarningToPipeAndLog( _
			 "At least one device has been converted to IP.&#x0a;" & _
			  "The MAC Address(es) will need to be programmed right away, using Database Programming.&#x0a;" & _
			  "Also, please verify the converted endpoints are associated with the correct keymap.&#x0a;" & _
			  "For 5000 CP version 2.4 and beyond, the Default Keymap will apply for all endpoint models or you may create additional keymaps based on model type.&#x0a;" & _
			  "Reference help documentation for more information.")
		End If

		' Runs only after every task finished without setting m_bAbort.
		AdjustVMSettings()
		' Without a log file the method returns here, and the trailing blank line is written only
		' when logging.
		If m_strLogFile = "" Then Exit Sub
		m_ioLogFile.WriteLine("")

ExitHere:
		Exit Sub

ErrorHandler:
		strMessage = "Convert"
		' False from HandleException leaves through ExitHere with the conversion incomplete; True
		' retries the failing statement.
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
	End Sub

	''' <summary>
	''' Adds up an expected step count: every node in the Elderix and excluded trees, the IT5K
	''' tree's node count twice, one step per candidate board ID in the renumbering, 2 more, and
	''' each task's own GetOperations. The sum is held in the Short return value, so a total above
	''' 32767 raises an overflow error to the caller. Reads m_frConfigure, so Analyze must have run.
	''' </summary>
	Public Function GetOperations() As Short
		' Operations for deleting elderix
		GetOperations = CShort( _
		 m_frConfigure.tvElderix.GetNodeCount(True))
		GetOperations = GetOperations + _
		 m_frConfigure.tvExcluded.GetNodeCount(True)
		' Operations for converting to it5k
		GetOperations = GetOperations + _
		 m_frConfigure.tvIT5K.GetNodeCount(True) + _
		 m_frConfigure.tvIT5K.GetNodeCount(True)
		' Operations for renumbering board IDs.
		GetOperations = GetOperations + m_nMaxBoards
		' Operations for additional tasks
		GetOperations = GetOperations + 2
		Dim SingleOper As Object
		' Late-bound, so each task object has to expose GetOperations.
		For Each SingleOper In m_colAdditionalConversionTasks
			GetOperations = GetOperations + SingleOper.GetOperations()
		Next
		Return GetOperations
	End Function
#End Region

#Region "Private Methods"

	''' <summary>
	''' Walks the given tree three levels deep. Each child of the root is logged; beneath it, nodes
	''' named "AB&lt;id&gt;" are boards, deleted with DeleteBoard and then followed by each device
	''' under them, while other nodes are devices and are deleted directly. Every visited node
	''' advances frMain's progress, and each loop stops once m_bAbort is set.
	''' </summary>
	Private Sub DeleteElderixBoardsAndDevices(ByRef tvGiven As System.Windows.Forms.TreeView)
		On Error GoTo ErrorHandler

		Dim nOrigBoardID As Short
		Dim nOrigBoardType As Short
		Dim node As System.Windows.Forms.TreeNode
		Dim subnode As System.Windows.Forms.TreeNode
		Dim subsubnode As System.Windows.Forms.TreeNode
		Dim rstPort As DAO.Recordset
		Dim rstDevice As DAO.Recordset

		node = tvGiven.Nodes(0)
		' A root with no children means nothing to delete; the loops below rely on FirstNode not
		' being Nothing.
		If node.Nodes.Count = 0 Then Exit Sub

		node = tvGiven.Nodes(0).FirstNode
		Do
			If m_strLogFile <> "" Then
				m_ioLogFile.WriteLine(node.Text)
			End If
			' Delete all devices under this node.
			If node.Nodes.Count > 0 Then
				subnode = node.FirstNode
				Do
					If Left(subnode.Name, 2) = "AB" Then
						' A board header is logged only when devices sit under it.
						If m_strLogFile <> "" And subnode.Nodes.Count > 0 Then
							m_ioLogFile.WriteLine("    " & subnode.Text)
						End If
						' The board ID is the name after its two-letter prefix, e.g. "AB12" gives
						' board 12; the board type comes from the node text.
						nOrigBoardID = CShort(Right(subnode.Name, Len(subnode.Name) - 2))
						nOrigBoardType = GetBoardTypeFromText(subnode.Text)
						' Board-level rows are removed first, then each device node under the
						' board in turn.
						DeleteBoard(nOrigBoardID, _
						 nOrigBoardType)
						If subnode.Nodes.Count > 0 Then
							subsubnode = subnode.FirstNode
							Do
								If m_strLogFile <> "" Then
									m_ioLogFile.WriteLine("    " & subsubnode.Text)
								End If
								DeleteDeviceNode(subsubnode, nOrigBoardID)
								subsubnode = subsubnode.NextNode
								frMain.IncrementProgress()
							Loop Until subsubnode Is Nothing Or m_bAbort = True
						End If
						Select Case nOrigBoardType
							' For board types 576 and 577, once the device nodes are gone, each
							' PortFolders row on the board that has no PhysicalDevices row on
							' circuit 1 is removed completely by DeleteBRIPort.
							Case 576, 577
								' Because MP devices each consume 2 Elderix ports, delete ports not removed through
								' ElderixPorts nodes in the Elderix tree.
								rstPort = m_dbTarget. _
								 OpenRecordset( _
								  "SELECT * FROM [PortFolders] WHERE [board_id] = " & CStr(nOrigBoardID))
								While Not rstPort.EOF
									rstDevice = m_dbTarget.OpenRecordset( _
									 "SELECT * FROM [PhysicalDevices] WHERE [board_id] = " & _
									  CStr(nOrigBoardID) & _
									  " AND [port] = " & rstPort.Fields("Port").Value & _
									  " AND [circuit] = 1")
									If rstDevice.EOF Then
										DeleteBRIPort(nOrigBoardID, CShort(rstPort.Fields("Port").Value), True)
									End If
									rstDevice.Close()
									rstPort.MoveNext()
								End While
								rstPort.Close()
						End Select
					Else
						' Non-Elderix Port.
						If m_strLogFile <> "" Then
							m_ioLogFile.WriteLine("    " & subnode.Text)
						End If
						' No board ID is passed for a device that is not under a board node.
						DeleteDeviceNode(subnode)
					End If
					subnode = subnode.NextNode
					frMain.IncrementProgress()
				Loop Until subnode Is Nothing Or m_bAbort = True
			End If
			node = node.NextNode
			frMain.IncrementProgress()
		Loop Until node Is Nothing Or m_bAbort = True
		Exit Sub

ErrorHandler:
		Dim strMessage As String = "DeleteElderixBoardsAndDevices"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
ExitHere:
	End Sub

	''' <summary>
	''' Device node names are a two-character prefix followed by a number. For a multi-device port
	''' that number is a row of m_arrMultiDevicePorts, and the device IDs in all three columns are
	''' deleted; DeleteDevice returns at once for ID 0, so empty columns cause nothing. Otherwise
	''' the number is the device ID itself.
	''' </summary>
	Private Sub DeleteDeviceNode(ByRef nodDevice As System.Windows.Forms.TreeNode, _
	 Optional ByVal nBoardID As Short = 0)
		On Error GoTo ErrorHandler

		Dim nDevicePort As Short
		Dim strMessage As String

		If IsMultiDevicePort(nodDevice.Name) Then
			nDevicePort = CShort( _
			 Right(nodDevice.Name, Len(nodDevice.Name) - 2))
			DeleteDevice(m_arrMultiDevicePorts(nDevicePort, 0))
			DeleteDevice(m_arrMultiDevicePorts(nDevicePort, 1))
			DeleteDevice(m_arrMultiDevicePorts(nDevicePort, 2))
		Else
			DeleteDevice( _
			 CInt(Right(nodDevice.Name, Len(nodDevice.Name) - 2)))
		End If

		Exit Sub

ErrorHandler:
		strMessage = "DeleteDeviceNode"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
ExitHere:
	End Sub

	''' <summary>
	''' Reshapes the Boards table and places devices on it in a fixed order. It pads the table with
	''' filler boards, sets default types by slot and moves each "I" board to the slot its tree node
	''' shows, then types every IT5K node's board and adjusts its devices or ports. After that it
	''' drops boards above m_nMaxBoards and their BoardsInformation rows, deletes ports 3 and above,
	''' and finally creates dual-T1 port rows or fills empty T1 boards through Board.DoTask. Fatal
	''' lookups call HandleFatalError and return at once, while normal completion and the error
	''' handler end at the label that closes the recordsets.
	''' </summary>
	Private Sub ConvertBoardsAndDevices()
		Dim objBoard As Board
		Dim objT1Port As T1Port
		Dim nCount As Short
		Dim nOrigBoardID As Short
		Dim nNewBoardType As Short
		Dim node As System.Windows.Forms.TreeNode
		Dim nodPort As System.Windows.Forms.TreeNode
		Dim nPort As Short
		Dim nNewT1BoardType As Short
		Dim nOrigSlot As Short
		Dim rstBoards As DAO.Recordset = Nothing
		Dim rstPortFolder As DAO.Recordset = Nothing
		Dim rstBoardsInformation As DAO.Recordset
		Dim strSQL As String
		Dim strText As String

		On Error GoTo ERROR_ConvertBoardsAndDevices

		rstBoards = m_dbTarget.OpenRecordset("Boards")
		rstBoardsInformation = m_dbTarget.OpenRecordset("BoardsInformation")
		'  Ensure 16 boards as required for an IP5010
		If rstBoards.RecordCount < 16 Then
			' Example: a table with 8 rows gets boards 9 to 15 typed 262 and board 16 typed 323,
			' each with a matching BoardsInformation row.
			For nCount = 9 To 15
				rstBoards.AddNew()
				rstBoards.Fields("board_id").Value = nCount
				rstBoards.Fields("slot_number").Value = nCount
				rstBoards.Fields("type_id").Value = CShort(262)
				rstBoards.Update()
				rstBoardsInformation.AddNew()
				rstBoardsInformation.Fields("board_id").Value = nCount
				rstBoardsInformation.Update()
			Next
			rstBoards.AddNew()
			rstBoards.Fields("board_id").Value = 16
			rstBoards.Fields("slot_number").Value = 16
			rstBoards.Fields("type_id").Value = CShort(323)
			rstBoards.Update()
			rstBoardsInformation.AddNew()
			' nCount is 16 here because the For loop leaves its counter one past 15, so this
			' BoardsInformation row matches board 16.
			rstBoardsInformation.Fields("board_id").Value = nCount
			rstBoardsInformation.Update()
		End If
		' Checked after the padding above, so a table that started with 8 rows now counts 16; when
		' m_nMaxBoards is larger, boards 17 to 32 are added the same way.
		If rstBoards.RecordCount < m_nMaxBoards Then
			For nCount = 17 To 31
				rstBoards.AddNew()
				rstBoards.Fields("board_id").Value = nCount
				rstBoards.Fields("slot_number").Value = nCount
				rstBoards.Fields("type_id").Value = CShort(262)
				rstBoards.Update()
				rstBoardsInformation.AddNew()
				rstBoardsInformation.Fields("board_id").Value = nCount
				rstBoardsInformation.Update()
			Next
			rstBoards.AddNew()
			rstBoards.Fields("board_id").Value = 32
			rstBoards.Fields("slot_number").Value = 32
			rstBoards.Fields("type_id").Value = CShort(323)
			rstBoards.Update()
			rstBoardsInformation.AddNew()
			' nCount is 32 after the 17-to-31 loop, matching board 32.
			rstBoardsInformation.Fields("board_id").Value = nCount
			rstBoardsInformation.Update()
		End If

		' Every board, padded or original, gets its default type from its slot: slots 7 to 9 keep
		' theirs, slots 16 and 32 get 323, all others 262. The next passes overwrite the type of
		' each board that appears in the IT5K tree.
		rstBoards.MoveFirst()
		While Not rstBoards.EOF
			rstBoards.Edit()
			If rstBoards.Fields("slot_number").Value = 7 _
			 Or rstBoards.Fields("slot_number").Value = 8 _
			 Or rstBoards.Fields("slot_number").Value = 9 Then
				' Slots 7 through 9 are left unchanged.
			ElseIf rstBoards.Fields("slot_number").Value = 16 _
			 Or rstBoards.Fields("slot_number").Value = 32 Then
				rstBoards.Fields("type_id").Value = CShort(323)
			Else
				rstBoards.Fields("type_id").Value = CShort(262)
			End If
			rstBoards.Update()
			rstBoards.MoveNext()
		End While
		rstBoards.Close()
		rstBoardsInformation.Close()

		frMain.IncrementProgress()

		If m_strLogFile <> "" Then
			m_ioLogFile.WriteLine(vbCrLf & m_frConfigure.m_nodIT5K.Text & " (Elderix Hardware Address)")
		End If
		' First pass over the IT5K tree's children: only nodes whose name starts with "I" are
		' handled, and their board keeps its ID but is moved to the slot shown in the node text.
		node = m_frConfigure.m_nodIT5K.FirstNode
		Do
			If Left(node.Name, 1) = "I" Then
				nOrigSlot = GetSlotFromText(node.Text)
				nOrigBoardID = CShort(Right(node.Name, Len(node.Name) - 2))
				strSQL = "SELECT * FROM [Boards] WHERE [board_id] = " & CStr(nOrigBoardID)
				rstBoards = m_dbTarget. _
				 OpenRecordset(strSQL)
				' A missing board is fatal: HandleFatalError is called and the method returns
				' without reaching the cleanup label.
				If rstBoards.EOF Then
					strText = "(ConvertBoardsAndDevices) Expected board ID (" & _
					 CStr(nOrigBoardID) & ") not found in database."
					HandleFatalError(strText)
					Exit Sub
				End If
				If rstBoards.Fields("slot_number").Value <> nOrigSlot Then
					' Swaps slots: the board now in nOrigSlot takes this board's current slot,
					' then this board takes nOrigSlot. E.g. board 5 sits in slot 3 and its node
					' shows slot 6: the board in slot 6 moves to 3 and board 5 to 6. The UPDATE
					' has to come first, because after the Edit its WHERE would also match board
					' 5.
					strSQL = "UPDATE [Boards] SET [slot_number] = " & rstBoards.Fields("slot_number").Value & _
					 " WHERE [slot_number] = " & nOrigSlot
					m_dbTarget.Execute(strSQL)
					rstBoards.Edit()
					rstBoards.Fields("slot_number").Value = nOrigSlot
					rstBoards.Update()
				End If
				rstBoards.Close()
			End If
			node = node.NextNode
			frMain.IncrementProgress()
		Loop Until node Is Nothing Or m_bAbort = True
		If m_bAbort Then Exit Sub

		' Second pass over every child: each node's board is found by the slot in its text, then
		' retyped from the same text.
		node = m_frConfigure.m_nodIT5K.FirstNode
		Do
			If m_strLogFile <> "" Then
				If InStr(node.Text, _
				 "IP Devices") <> 0 Then
					m_ioLogFile.WriteLine("    IP Devices")
				Else
					m_ioLogFile.WriteLine("    " & node.Text)
				End If
			End If
			nOrigSlot = GetSlotFromText(node.Text)
			strSQL = "SELECT * FROM [Boards] WHERE [slot_number] = " & CStr(nOrigSlot)
			rstBoards = m_dbTarget. _
			 OpenRecordset(strSQL)
			' Exactly one Boards row per slot is required; none or several is fatal and ends the
			' method.
			If rstBoards.EOF Then
				strText = "(ConvertBoardsAndDevices) Record for slot " & _
				 CStr(nOrigSlot) & " not found in Boards table."
				HandleFatalError(strText)
				Exit Sub
			End If
			If rstBoards.RecordCount > 1 Then
				strText = "(ConvertBoardsAndDevices) Multiple records for slot " & _
				 CStr(nOrigSlot) & " found in Boards table."
				HandleFatalError(strText)
				Exit Sub
			End If
			nOrigBoardID = rstBoards.Fields("board_id").Value
			nNewBoardType = GetBoardTypeFromText(node.Text)
			rstBoards.Edit()
			rstBoards.Fields("type_id").Value = nNewBoardType
			rstBoards.Update()
			' "I" nodes only have their devices moved. "C" nodes dispatch on the new type: 882,
			' 1006 and 1007 get a T1ISDNBoards row, with 1006 and 1007 adjusting ports rather than
			' devices, and 845 inserts an IP board and converts its devices to IP. Nodes with any
			' other prefix are only renamed.
			If Left(node.Name, 1) = "I" Then
				AdjustDevicesOnBoard(node, nOrigBoardID, nNewBoardType)
			Else
				If Left(node.Name, 1) = "C" Then
					Select Case nNewBoardType
						Case 882
							AddBoardEntry("T1ISDNBoards", nOrigBoardID)
							AdjustDevicesOnBoard(node, nOrigBoardID, nNewBoardType)
						Case 1006, 1007
							AddBoardEntry("T1ISDNBoards", nOrigBoardID)
							AdjustPortsOnBoard(node, nOrigBoardID, nNewBoardType)
						Case 253, 261, 491, 483
							AdjustDevicesOnBoard(node, nOrigBoardID, nNewBoardType)
						Case 845
							InsertIPBoard(7)
							AdjustIPDevices(node)
						Case Else
							AdjustDevicesOnBoard(node, nOrigBoardID, nNewBoardType)
					End Select
				End If
				' Renamed "IB<board id>" so the dual-T1 pass below can read every node's board ID
				' from the characters after the first two.
				node.Name = "IB" & CStr(nOrigBoardID)
			End If
			rstBoards.Close()
			node = node.NextNode
			frMain.IncrementProgress()
		Loop Until node Is Nothing Or m_bAbort = True
		If m_bAbort Then Exit Sub

		' Delete boards in slots above the maximum.
		strSQL = "DELETE * FROM [Boards] WHERE [slot_number] > " & _
		 CStr(m_nMaxBoards)
		m_dbTarget.Execute(strSQL)
		' Each BoardsInformation row whose board_id no longer exists in Boards is deleted, each
		' checked with its own probe query.
		rstBoardsInformation = m_dbTarget. _
		 OpenRecordset("BoardsInformation")
		While Not rstBoardsInformation.EOF
			strSQL = "SELECT * FROM [Boards] WHERE [board_id] = " & _
			  rstBoardsInformation.Fields("board_id").Value
			rstBoards = m_dbTarget. _
			 OpenRecordset(strSQL)
			If rstBoards.EOF Then
				rstBoardsInformation.Delete()
			End If
			rstBoards.Close()
			rstBoardsInformation.MoveNext()
		End While
		rstBoardsInformation.Close()

		frMain.IncrementProgress()

		' Delete all ports above 2.
		m_dbTarget.Execute("DELETE * FROM [PortFolders] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [PortsInfo] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [PortsErrorUpdate] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [ISDNPorts] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [BRIPorts] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [BRIPortsInfo] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [BRIDailyErrorCounts] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [BRIHourlyErrorCounts] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [T1CallType] WHERE [port] >= 3")
		m_dbTarget.Execute("DELETE * FROM [BRITei] WHERE [port] >= 3")

		' Change all ports of type 593 to type 606.
		m_dbTarget.Execute("UPDATE [PortFolders] SET [port_type_id] = 606 WHERE [port_type_id] = 593")

		frMain.IncrementProgress()

		' Dual-T1 pass: for each node typed 1006 or 1007, a PortFolders row is created for each
		' child port node, numbered 1, 2 and so on in tree order, with type and enum chosen from
		' the port text.
		If m_bDualT1 Then
			node = m_frConfigure.m_nodIT5K.FirstNode
			Do
				nOrigBoardID = CShort(Right(node.Name, _
				 Len(node.Name) - 2))
				nNewBoardType = GetBoardTypeFromText(node.Text)
				If nNewBoardType = 1006 Or _
				 nNewBoardType = 1007 Then
					nPort = 1
					nodPort = node.FirstNode
					Do
						rstPortFolder = m_dbTarget.OpenRecordset( _
						 "PortFolders")
						rstPortFolder.AddNew()
						rstPortFolder.Fields("board_id").Value = nOrigBoardID
						rstPortFolder.Fields("Port").Value = nPort
						If nNewBoardType = 1006 Then
							' "T1/PRI" and "E1/PRI" are tested before "T1" and "E1" because the
							' shorter strings also occur inside the longer ones; text matching
							' none of them leaves both type fields unset.
							If InStr(nodPort.Text, "T1/PRI") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1045)
								rstPortFolder.Fields("port_enum").Value = CShort(6)
							ElseIf InStr(nodPort.Text, "E1/PRI") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1046)
								rstPortFolder.Fields("port_enum").Value = CShort(7)
							ElseIf InStr(nodPort.Text, "T1") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1043)
								rstPortFolder.Fields("port_enum").Value = CShort(2)
							ElseIf InStr(nodPort.Text, "E1") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1044)
								rstPortFolder.Fields("port_enum").Value = CShort(5)
							End If
						Else
							' The 1007 branch tests in the same order with its own codes.
							If InStr(nodPort.Text, "T1/PRI") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1014)
								rstPortFolder.Fields("port_enum").Value = CShort(10)
							ElseIf InStr(nodPort.Text, "E1/PRI") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1015)
								rstPortFolder.Fields("port_enum").Value = CShort(11)
							ElseIf InStr(nodPort.Text, "T1") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1012)
								rstPortFolder.Fields("port_enum").Value = CShort(8)
							ElseIf InStr(nodPort.Text, "E1") Then
								rstPortFolder.Fields("port_type_id").Value = CShort(1013)
								rstPortFolder.Fields("port_enum").Value = CShort(9)
							End If
						End If
						rstPortFolder.Update()
						rstPortFolder.Close()

						' Ports named with "I" keep the port rows that AdjustPortsOnBoard moved
						' onto this board. Other ports get new PortsInfo, PortsErrorUpdate and
						' T1E1Ports rows plus 8 daily and 25 hourly error-count rows.
						If Left(nodPort.Name, 1) <> "I" Then
							AddPortEntry("PortsInfo", _
							 nOrigBoardID, nPort)
							AddPortEntry("PortsErrorUpdate", _
							 nOrigBoardID, nPort)
							AddPortEntry("T1E1Ports", _
							 nOrigBoardID, nPort)
							AddPortEntries("T1DailyErrorCounts", "day", _
							 nOrigBoardID, nPort, 8)
							AddPortEntries("T1HourlyErrorCounts", "hour", _
							 nOrigBoardID, nPort, 25)
							' Ports named with "N" get only those rows; the rest are also set up
							' through T1Port.DoTask.
							If Left(nodPort.Name, 1) <> "N" Then
								nNewT1BoardType = GetBoardTypeFromText(nodPort.Text)
								If nNewBoardType = 1007 Then
									' Shifts a 1006-range type onto the 1007 range by the offset
									' between the two code tables above, e.g. 1045 - 1043 + 1012 =
									' 1014.
									nNewT1BoardType = _
									 nNewT1BoardType - 1043 + 1012
								End If
								objT1Port = New T1Port
								objT1Port.DoTask(m_dbTarget, _
								 33, _
								 nNewBoardType, _
								 nOrigBoardID, nPort, nNewT1BoardType, _
								 m_nCountry)
								objT1Port = Nothing
							End If
						End If
						nodPort = nodPort.NextNode
						nPort = nPort + 1
					Loop Until nodPort Is Nothing
				End If
				node = node.NextNode
				frMain.IncrementProgress()
			Loop Until node Is Nothing Or m_bAbort = True
			If m_bAbort Then Exit Sub
		Else
			' Without dual T1, each board of type 253, 261, 491 or 483 that has no PortsInfo row
			' is set up through Board.DoTask, in slot order.
			rstBoards = m_dbTarget. _
			 OpenRecordset( _
			  "SELECT * FROM [Boards] WHERE [type_id] = 253" & _
			  " OR [type_id] = 261" & _
			  " OR [type_id] = 491" & _
			  " OR [type_id] = 483" & _
			  " ORDER BY [slot_number] ASC")
			While Not rstBoards.EOF
				rstPortFolder = m_dbTarget. _
				 OpenRecordset("SELECT * FROM [PortsInfo] WHERE [board_id] = " & rstBoards.Fields("board_id").Value)
				If rstPortFolder.EOF Then
					objBoard = New Board
					objBoard.DoTask(m_dbTarget, 7, rstBoards.Fields("type_id").Value, _
					 rstBoards.Fields("board_id").Value)
					objBoard = Nothing
				End If
				rstPortFolder.Close()
				rstBoards.MoveNext()
			End While
			rstBoards.Close()
		End If
		frMain.IncrementProgress()

ERROR_ConvertBoardsAndDevices_Exit:
		' Reached on normal completion and from the error handler; On Error Resume Next lets Close
		' fail quietly on recordsets already closed or never opened.
		On Error Resume Next
		rstBoards.Close()
		rstPortFolder.Close()
		rstBoardsInformation.Close()

		Exit Sub

ERROR_ConvertBoardsAndDevices:
		strText = "ConvertBoardsAndDevices"
		' True retries the failing statement through Resume; otherwise control goes to the cleanup
		' label.
		If HandleException(strText) Then
			Resume
		End If
		Resume ERROR_ConvertBoardsAndDevices_Exit
	End Sub

	''' <summary>
	''' Adds one row with only board and port set; every other column takes its table default.
	''' </summary>
	Private Sub AddPortEntry(ByVal strTable As String, _
	 ByVal nBoardID As Short, _
	 ByVal nPort As Short)
		Dim rstPort As DAO.Recordset
		rstPort = m_dbTarget.OpenRecordset(strTable)
		rstPort.AddNew()
		rstPort.Fields("board_id").Value = nBoardID
		rstPort.Fields("Port").Value = nPort
		rstPort.Update()
		rstPort.Close()
	End Sub

	''' <summary>
	''' Adds nCount rows for one port, numbering strField from 1 to nCount, e.g. nCount 25 with
	''' "hour" gives hours 1 to 25; a count below 1 adds no rows.
	''' </summary>
	Private Sub AddPortEntries(ByVal strTable As String, _
	 ByVal strField As String, _
	 ByVal nBoardID As Short, _
	 ByVal nPort As Short, _
	 ByVal nCount As Short)
		Dim nField As Short
		Dim rstPort As DAO.Recordset
		rstPort = m_dbTarget.OpenRecordset(strTable)
		For nField = 1 To nCount
			rstPort.AddNew()
			rstPort.Fields("board_id").Value = nBoardID
			rstPort.Fields("Port").Value = nPort
			rstPort.Fields(strField).Value = nField
			rstPort.Update()
		Next
		rstPort.Close()
	End Sub

	''' <summary>
	''' Adds one row for each port from 1 to nPorts on the board; zero adds none.
	''' </summary>
	Private Sub AddPorts(ByVal strTable As String, _
	 ByVal nBoardID As Short, _
	 ByVal nPorts As Short)
		Dim nPort As Short
		Dim rstPort As DAO.Recordset
		rstPort = m_dbTarget.OpenRecordset(strTable)
		For nPort = 1 To nPorts
			rstPort.AddNew()
			rstPort.Fields("board_id").Value = nBoardID
			rstPort.Fields("Port").Value = nPort
			rstPort.Update()
		Next
		rstPort.Close()
	End Sub

	''' <summary>
	''' Converts each device under an IP board node. It logs the device, and for most original types
	''' adds IPDevices rows (default network group) and IPNetworkConfigurations rows. It then
	''' removes the device's PhysicalDevices row and applies the device type from the node text. A
	''' device that newly becomes DEVICE_TYPE_ELDERIX_IP_ENDPOINT also gets fixed keyset volumes,
	''' NAT type and audio port, and some station languages reset.
	''' </summary>
	Private Sub AdjustIPDevices(ByRef nodBoard As System.Windows.Forms.TreeNode)
		On Error GoTo ErrorHandler

		Dim nRightClickChars As Short
		Dim nodDevice As System.Windows.Forms.TreeNode
		Dim rstDevice As DAO.Recordset
		Dim rstKeysets As DAO.Recordset
		Dim rstIPDevice As DAO.Recordset
		Dim rstStations As DAO.Recordset
		Dim strMessage As String
		Dim strRightClick As String
		Dim nOrigDeviceType As String
		Dim nNewDeviceType As String
		Dim lDeviceID As String
		Dim strSQL As String
		Dim nLanguage As Byte
		Dim nSecLanguage As Byte

		If nodBoard.Nodes.Count = 0 Then Exit Sub

		nodDevice = nodBoard.FirstNode
		Do
			strRightClick = ""
			' A Tag starting with a digit carries a hardware address; GetHardwareAddressChars says
			' how many leading characters of it to show in parentheses before the device text in
			' the log.
			If nodDevice.Tag <> "" Then
				If IsNumeric(Left(nodDevice.Tag, 1)) Then
					nRightClickChars = _
					 GetHardwareAddressChars(nodDevice.Tag)
					strRightClick = "(" & _
					 Left(nodDevice.Tag, nRightClickChars) & ")  "
				End If
			End If
			If m_strLogFile <> "" Then
				m_ioLogFile.WriteLine("        " & _
				 strRightClick & nodDevice.Text)
			End If
			' The device ID is the node name after its two-character prefix.
			lDeviceID = Right(nodDevice.Name, Len(nodDevice.Name) - 2)
			strSQL = "SELECT * FROM [Devices] WHERE [device_id] = " & lDeviceID
			rstDevice = m_dbTarget. _
			 OpenRecordset(strSQL)
			' A missing device calls HandleFatalError, but the loop still goes on to the next node
			' unless m_bAbort is set.
			If rstDevice.EOF Then
				strMessage = "(AdjustIPDevices) Expected device ID (" & _
				 lDeviceID & ") not found in Devices table."
				HandleFatalError(strMessage)
			Else
				' Both device types are held as strings, so the comparisons below compare their
				' text forms.
				nNewDeviceType = GetDeviceNodeTypeFromText(nodDevice.Text)
				nOrigDeviceType = rstDevice.Fields("device_type").Value
				' Select on original device type
				Select Case rstDevice.Fields("device_type").Value
					' Devices of these original types still lose their PhysicalDevices row and may
					' change type, but get no IP rows and do not set m_bConvertedToIP.
					Case 741, 742, 890, 780, 781, 802, 1058
						' No IP configuration is added for these device types.
					Case Else
						If rstDevice.Fields("device_type").Value = DEVICE_TYPE_KEYSET Then
							strSQL = "SELECT [attached_device_type_id] FROM [Keysets] WHERE [device_id] = " & lDeviceID
							rstKeysets = m_dbTarget.OpenRecordset(strSQL)
							' A keyset whose attached device type is 1 has it reset to 0 before it
							' becomes an IP device.
							If rstKeysets.Fields("attached_device_type_id").Value = 1 Then
								rstKeysets.Edit()
								rstKeysets.Fields("attached_device_type_id").Value = 0
								rstKeysets.Update()
							End If
							rstKeysets.Close()
						End If

						rstIPDevice = m_dbTarget.OpenRecordset("IPDevices")
						rstIPDevice.AddNew()
						rstIPDevice.Fields("device_id").Value = lDeviceID
						rstIPDevice.Fields("network_group_device_id").Value = m_nDefaultNetworkGroupID
						rstIPDevice.Update()
						rstIPDevice.Close()

						rstIPDevice = m_dbTarget.OpenRecordset("IPNetworkConfigurations")
						rstIPDevice.AddNew()
						rstIPDevice.Fields("device_id").Value = lDeviceID
						rstIPDevice.Fields("device_mac_address").Value = "00:00:00:00:00:00"
						rstIPDevice.Update()
						rstIPDevice.Close()

						m_bConvertedToIP = True
				End Select

				' Delete existing PhysicalDevices entry since this device is no longer on a board.
				strSQL = "DELETE * FROM [PhysicalDevices] WHERE [device_id] = " & lDeviceID
				' Runs for every device found, whatever its type.
				m_dbTarget.Execute(strSQL)

				If nNewDeviceType <> nOrigDeviceType Then
					rstDevice.Edit()
					rstDevice.Fields("device_type").Value = nNewDeviceType
					rstDevice.Update()
				End If

				' Only a device that changes into the IP endpoint type gets these defaults; one
				' that already had that type keeps its settings.
				If nNewDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT _
				 And nOrigDeviceType <> DEVICE_TYPE_ELDERIX_IP_ENDPOINT Then
					' Update volume settings for the converted device.
					strSQL = "UPDATE Keysets SET [ic_volume] = 2052"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE Keysets SET [co_volume] = 2052"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE Keysets SET [background_volume] = 2056"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE Keysets SET [tone_volume] = 2052"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE Keysets SET [headset_ic_volume] = 4"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE Keysets SET [headset_co_volume] = 4"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE Keysets SET [headset_tone_volume] = 4"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE IPDevices SET [remote_server_nat_type] = 0"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "UPDATE IPNetworkConfigurations SET [audio_stream_receive_port] = 50100"
					strSQL = strSQL & " WHERE [device_id] = " & _
					 lDeviceID & ";"
					m_dbTarget.Execute(strSQL)

					strSQL = "SELECT * FROM Stations WHERE [device_id] = " & _
					 lDeviceID & ";"
					' Defaults for when no Stations row exists; neither is 4, so no update
					' follows.
					nLanguage = 0
					nSecLanguage = 1
					rstStations = m_dbTarget.OpenRecordset(strSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
					If Not rstStations.EOF Then
						nLanguage = rstStations.Fields("language_type_id").Value
						nSecLanguage = rstStations.Fields("secondary_language_type_id").Value
					End If
					rstStations.Close()

					' A language value of 4 is replaced with 0 for the primary language and with 1
					' for the secondary language.
					If nLanguage = 4 Then
						strSQL = "UPDATE Stations SET [language_type_id] = 0"
						strSQL = strSQL & " WHERE [device_id] = " & _
						 lDeviceID & ";"
						m_dbTarget.Execute(strSQL)
					End If
					If nSecLanguage = 4 Then
						strSQL = "UPDATE Stations SET [secondary_language_type_id] = 1"
						strSQL = strSQL & " WHERE [device_id] = " & _
						 lDeviceID & ";"
						m_dbTarget.Execute(strSQL)
					End If
				End If
			End If
			rstDevice.Close()
			nodDevice = nodDevice.NextNode
			frMain.IncrementProgress()
		Loop Until nodDevice Is Nothing Or m_bAbort = True

		Exit Sub

ErrorHandler:
		strMessage = "AdjustIPDevices"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
ExitHere:
	End Sub

	''' <summary>
	''' Removes a board's rows from the board-level tables. For types 253, 261, 491 and 483 it also
	''' clears the T1 and port tables, renumbers the reference clock list and deletes the trunk
	''' groups that NodeTrunkGroups lists for the board. Cleanup.CleanDatabase then runs with
	''' argument 6 for the board, and the Boards row itself is kept but retyped to 262.
	''' </summary>
	Private Sub DeleteBoard(ByVal nBoardID As Short, ByVal nBoardType As Short)
		On Error GoTo ErrorHandler

		Dim rstPort As DAO.Recordset

		DeleteBoardTableEntry("T1ISDNBoards", nBoardID)
		DeleteBoardTableEntry("IPBoards", nBoardID)
		DeleteBoardTableEntry("IPVoiceChannels", nBoardID)
		DeleteBoardTableEntry("OptionsBoards", nBoardID)
		DeleteBoardTableEntry("DSPs", nBoardID)

		Select Case nBoardType
			Case 253, 261, 491, 483
				DeleteBoardTableEntry("T1HourlyErrorCounts", nBoardID)
				DeleteBoardTableEntry("T1DailyErrorCounts", nBoardID)
				DeleteBoardTableEntry("E1MfcR2", nBoardID)
				DeleteBoardTableEntry("T1E1Ports", nBoardID)
				DeleteBoardTableEntry("ISDNPorts", nBoardID)
				DeleteBoardTableEntry("PRIPorts", nBoardID)
				DeleteBoardTableEntry("PortsInfo", nBoardID)
				DeleteBoardTableEntry("PortsErrorUpdate", nBoardID)
				DeleteBoardTableEntry("T1CallType", nBoardID)
				AddDeleteGeneric.RenumberOrdered_GenericTable(m_dbTarget, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")
				' Delete from node trunk group table.
				rstPort = m_dbTarget.OpenRecordset( _
				 "SELECT * FROM [NodeTrunkGroups] WHERE [board_id] = " & CStr(nBoardID))
				While Not rstPort.EOF
					' Passing type 199 selects DeleteDevice's trunk-group case.
					DeleteDevice( _
					 rstPort.Fields("device_id").Value, 199)
					rstPort.MoveNext()
				End While
				rstPort.Close()
		End Select

		' CleanDatabase takes its IDs as an Object array, here holding a single board ID.
		Dim arrBoards(0) As Object
		arrBoards(0) = nBoardID
		Cleanup.CleanDatabase(m_dbTarget, arrBoards, 6)

		m_dbTarget.Execute( _
		 "UPDATE [Boards] SET [type_id] = 262 WHERE [board_id] = " & CStr(nBoardID))

ExitHere:
		Exit Sub

ErrorHandler:
		Dim strMessage As String = "DeleteBoard"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere

	End Sub

	''' <summary>
	''' Deletes every row of strTable for the board; a board with no rows there is not an error.
	''' </summary>
	Private Sub DeleteBoardTableEntry(ByVal strTable As String, ByVal nBoardID As Short)

		m_dbTarget.Execute("DELETE * FROM [" & strTable & "] WHERE [board_id] = " & CStr(nBoardID))

	End Sub

	''' <summary>
	''' Removes a port's rows from the port tables. With bCompletely the PortFolders row goes too;
	''' otherwise the folder stays, reset to enum 0 and type 591, and fresh PortsInfo and
	''' PortsErrorUpdate rows replace the ones just deleted.
	''' </summary>
	Private Sub DeleteBRIPort(ByVal nBoardID As Short, _
	 ByVal nPort As Short, _
	 ByVal bCompletely As Boolean)
		On Error GoTo ErrorHandler

		Dim strWhere As String

		strWhere = " WHERE [board_id] = " & CStr(nBoardID) & _
		 " AND [port] = " & CStr(nPort)
		m_dbTarget.Execute("DELETE * FROM [PortsInfo]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [PortsErrorUpdate]" & _
		 strWhere)
		AddDeleteGeneric.RenumberOrdered_GenericTable(m_dbTarget, "sqVbT1ReferenceClockList", "[order]", "[reference_clock_list_type]")
		If bCompletely = True Then
			m_dbTarget.Execute("DELETE * FROM [PortFolders]" & _
			 strWhere)
		Else
			' These adds follow the deletes above, so the port ends with exactly one new row in
			' each of the two tables.
			AddPortEntry("PortsInfo", nBoardID, nPort)
			AddPortEntry("PortsErrorUpdate", nBoardID, nPort)
			m_dbTarget.Execute("UPDATE [PortFolders] SET [port_enum] = 0, [port_type_id] = 591" & _
			 strWhere)
		End If
		m_dbTarget.Execute("DELETE * FROM [ISDNPorts]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [BRIPorts]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [BRIPortsInfo]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [BRIDailyErrorCounts]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [BRIHourlyErrorCounts]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [T1CallType]" & _
		 strWhere)
		m_dbTarget.Execute("DELETE * FROM [BRITei]" & _
		 strWhere)

ExitHere:
		Exit Sub

ErrorHandler:
		Dim strMessage As String = "DeleteBRIPort"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere

	End Sub

	''' <summary>
	''' Deletes a device and its type-specific rows. With the default type, the device is looked up
	''' in QueryDevices to get its type, extension, board and port, and its Devices and
	''' PhysicalDevices rows are removed first; a caller passing a type skips that lookup. ID 0
	''' returns at once, which lets callers pass empty slots of m_arrMultiDevicePorts.
	''' </summary>
	Private Sub DeleteDevice(ByVal lDeviceID As Integer, _
	 Optional ByVal nDeviceType As Short = 0)
		On Error GoTo ErrorHandler

		Dim rstDevice As DAO.Recordset
		Dim strSQL As String
		Dim strMessage As String
		Dim strWhere As String
		Dim arrArguments(0) As Object
		Dim arrExtensions(0) As Object
		Dim lIPDevice As Integer
		Dim nBoardID As Short
		Dim nPort As Short

		If lDeviceID = 0 Then Exit Sub
		arrArguments(0) = lDeviceID

		If nDeviceType = DEVICE_TYPE_NONE Then

			strSQL = "SELECT * FROM [QueryDevices] WHERE [device_id] = " & CStr(lDeviceID)
			rstDevice = m_dbTarget.OpenRecordset(strSQL)
			If rstDevice.EOF Then
				strMessage = "DeleteDevice: Expected device ID (" & _
				 CStr(lDeviceID) & ") not found in QueryDevices"
				strWhere = " Please contact Technical Support if this problem continues."
				HandleNonFatalError(strMessage, strWhere)
				Exit Sub
			End If
			' folder_type becomes the type that the Select below dispatches on.
			nDeviceType = rstDevice.Fields("folder_type").Value
			arrExtensions(0) = rstDevice.Fields("extension").Value
			nBoardID = rstDevice.Fields("board_id").Value
			nPort = rstDevice.Fields("Port").Value
			rstDevice.Close()

			DeleteTableEntry("Devices", lDeviceID, _
			 "device_id")
			DeleteTableEntry("PhysicalDevices", lDeviceID, _
			 "device_id")
		End If

		Dim arrDevices(0) As Object

		Select Case nDeviceType
			Case 119, 120, _
			 741, 742, _
			 890, _
			 578, _
			 721
				DeleteTableEntry("Stations", lDeviceID, _
				 "device_id")
				DeleteTableEntry("Keysets", lDeviceID, _
				 "device_id")
				DeleteTableEntry("SingleLines", lDeviceID, _
				 "device_id")
				DeleteTableEntry("Modems", lDeviceID, _
				 "device_id")
				DeleteTableEntry("BChannelStations", lDeviceID, _
				 "device_id")
				DeleteTableEntry("StationForwardingPaths", lDeviceID, _
				 "device_id")
				DeleteTableEntry("StationProgrammableKeys", lDeviceID, _
				 "device_id")
				DeleteTableEntry("StationSpeedDialNumbers", lDeviceID, _
				 "device_id")
				DeleteTableEntry("StationForwardInformation", lDeviceID, _
				 "device_id")
				DeleteTableEntry("IPDevices", lDeviceID, _
				 "device_id")
				DeleteTableEntry("IPNetworkConfigurations", lDeviceID, _
				 "device_id")
				' Extension-linked IDs and mailbox flags are cleared for the extension read from
				' QueryDevices, then CleanDatabase runs with argument 1 for the device.
				ChangeExtension.DeleteAssociatedExtensionIDs(m_dbTarget, arrExtensions)
				ChangeExtension.RemoveAssociatedMailboxFlags(m_dbTarget, arrExtensions)
				Cleanup.CleanDatabase(m_dbTarget, arrArguments, 1)
			Case 136
				DeleteTableEntry("SerialPorts", lDeviceID, _
				 "device_id")
				Cleanup.CleanDatabase(m_dbTarget, arrArguments, 1)
			Case 138
				DeleteTableEntry("PagePorts", lDeviceID, _
				 "device_id")
				Cleanup.CleanDatabase(m_dbTarget, arrArguments, 1)
			Case 695
				DeleteTableEntry("IPConnections", lDeviceID, _
				 "device_id")
				DeleteTableEntry("CallConfigurationsPCMA", lDeviceID, _
				 "device_id")
				Cleanup.CleanDatabase(m_dbTarget, arrArguments, 1)
			Case 123, 124, _
			 125, 126, _
			 127, 128, 780, _
			 781, 802
				' For the MGCP gateway type, each endpoint whose mgcp_gateway_device_id is this
				' device is deleted first, with its Devices, IPDevices, Trunks and MGCPEndpoints
				' rows; the endpoint ID comes from the first column.
				If nDeviceType = DEVICE_TYPE_MGCP_GATEWAY_AND_ENDPOINT Then
					' Remove the endpoints attached to this gateway.
					strSQL = "SELECT * FROM [MGCPEndpoints] WHERE [mgcp_gateway_device_id] = " & CStr(lDeviceID)
					rstDevice = m_dbTarget.OpenRecordset(strSQL)
					While Not rstDevice.EOF
						lIPDevice = CInt(rstDevice.Fields(0).Value)
						arrDevices(0) = lIPDevice
						DeleteTableEntry("Devices", lIPDevice, _
						 "device_id")
						DeleteTableEntry("IPDevices", lIPDevice, _
						 "device_id")
						DeleteTableEntry("Trunks", lIPDevice, _
						 "device_id")
						DeleteTableEntry("MGCPEndpoints", lIPDevice, _
						 "device_id")
						Cleanup.CleanDatabase(m_dbTarget, arrDevices, 1)
						rstDevice.MoveNext()
					End While
					rstDevice.Close()
				End If
				DeleteTableEntry("Trunks", lDeviceID, _
				 "device_id")
				DeleteTableEntry("Bchannels", lDeviceID, _
				 "device_id")
				DeleteTableEntry("LoopStarts", lDeviceID, _
				 "device_id")
				DeleteTableEntry("MGCPGateways", lDeviceID, _
				 "device_id")
				DeleteTableEntry("MGCPEndpoints", lDeviceID, _
				 "device_id")
				DeleteTableEntry("GroundStarts", lDeviceID, _
				 "device_id")
				DeleteTableEntry("DIDs", lDeviceID, _
				 "device_id")
				DeleteTableEntry("EAndMs", lDeviceID, _
				 "device_id")
				DeleteTableEntry("MFCs", lDeviceID, _
				 "device_id")
				DeleteTableEntry("IPDevices", lDeviceID, _
				 "device_id")
				DeleteTableEntry("SIPTrunks", lDeviceID, _
				 "device_id")
				Cleanup.CleanDatabase(m_dbTarget, arrArguments, 1)
			' For trunk groups, the ID is also matched against the trunk_group_id,
			' co_trunk_group_id and group_device_id columns of the access and ring-in lists.
			Case 129, 199
				DeleteTableEntry("Devices", lDeviceID, _
				 "device_id")
				DeleteTableEntry("TrunkGroups", lDeviceID, _
				 "device_id")
				DeleteTableEntry("COTrunkGroups", lDeviceID, _
				 "device_id")
				DeleteTableEntry("NodeTrunkGroups", lDeviceID, _
				 "device_id")
				' Referenced by Trunk Groups
				DeleteTableEntry("TrunkGroupDayOutgoingAccessList", lDeviceID, _
				 "trunk_group_id")
				DeleteTableEntry("TrunkGroupNightOutgoingAccessList", lDeviceID, _
				 "trunk_group_id")
				DeleteTableEntry("COTrunkGroupAbsorbedPatterns", lDeviceID, _
				 "device_id")
				DeleteTableEntry("COTrunkGroupDayAnswerAccessList", lDeviceID, _
				 "co_trunk_group_id")
				DeleteTableEntry("COTrunkGroupNightAnswerAccessList", lDeviceID, _
				 "co_trunk_group_id")
				DeleteTableEntry("COTrunkGroupDayMultipleRingInList", lDeviceID, _
				 "co_trunk_group_id")
				DeleteTableEntry("COTrunkGroupNightMultipleRingInList", lDeviceID, _
				 "co_trunk_group_id")
				DeleteTableEntry("DeviceDayClassOfServices", lDeviceID, _
				 "device_id")
				DeleteTableEntry("DeviceNightClassOfServices", lDeviceID, _
				 "device_id")
				' Referenced by Emergency
				DeleteTableEntry("EmergencyDayOutgoingAccessList", lDeviceID, _
				 "group_device_id")
				DeleteTableEntry("EmergencyNightOutgoingAccessList", lDeviceID, _
				 "group_device_id")
				Cleanup.CleanDatabase(m_dbTarget, arrArguments, 1)
			' Types 722 and 653 delete one table row each and do not run CleanDatabase.
			Case 722
				DeleteTableEntry("CpcIPPorts", lDeviceID, _
				 "device_id")
			Case 653
				DeleteTableEntry("DSSsACP", lDeviceID, _
				 "device_id")
			' Unknown types are reported as non-fatal; rows already deleted above stay deleted.
			Case Else
				strSQL = "(DeleteDevice) Unexpected device type: " & CStr(nDeviceType) & "."
				strMessage = " Please contact Technical Support if this problem continues."
				HandleNonFatalError(strSQL, strMessage)
		End Select

ExitHere:
		Exit Sub

ErrorHandler:
		strSQL = "DeleteDevice"
		If HandleException(strSQL) Then
			Resume
		End If
		Resume ExitHere
	End Sub

	''' <summary>
	''' Handles a board node whose children are ports. Each port is logged with its Tag slot
	''' inserted after the first 8 characters of its text, and its port number comes from characters
	''' 7 and 8. Ports named with "I" have their port-1 rows moved from the parked board ID to this
	''' board and port, and the devices under each port are adjusted.
	''' </summary>
	Private Sub AdjustPortsOnBoard(ByRef nodBoard As System.Windows.Forms.TreeNode, _
	 ByVal nBoardID As Short, _
	 ByVal nBoardType As Short)
		On Error GoTo ErrorHandler

		Dim nodPort As System.Windows.Forms.TreeNode
		Dim nPort As Short
		Dim nOrigBoardID As Short
		Dim strSlot As String
		Dim strMessage As String

		If nodBoard.Nodes.Count <> 0 Then
			nodPort = nodBoard.FirstNode
			Do
				If nodPort.Tag <> "" Then
					strSlot = "  (" & GetSlotFromText(nodPort.Tag) & ")"
				Else
					strSlot = ""
				End If
				If m_strLogFile <> "" Then
					m_ioLogFile.WriteLine("        " & _
					 Left(nodPort.Text, 8) & _
					 strSlot & Right(nodPort.Text, Len(nodPort.Text) - 8))
				End If

				' E.g. characters 7 and 8 reading "02" give port 2.
				nPort = CShort(Mid(nodPort.Text, 7, 2))
				If Left(nodPort.Name, 1) = "I" Then
					nOrigBoardID = CShort(Right(nodPort.Name, Len(nodPort.Name) - 2))
					' Rows already at board nBoardID port 1 need no move. PortFolders is not in
					' this list, because the dual-T1 pass creates those rows.
					If nBoardID <> nOrigBoardID Or _
					 nPort <> 1 Then
						AdjustPort("PortsInfo", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("PortsErrorUpdate", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("ISDNPorts", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("T1E1Ports", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("PRIPorts", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("T1CallType", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("T1DailyErrorCounts", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("T1HourlyErrorCounts", nOrigBoardID, 1, nBoardID, nPort)
						AdjustPort("NodeTrunkGroups", nOrigBoardID, 1, nBoardID, nPort)
					End If
				End If
				If nodPort.Nodes.Count > 0 Then
					AdjustDevicesOnBoard(nodPort, nBoardID, nBoardType)
				End If
				nodPort = nodPort.NextNode
				frMain.IncrementProgress()
			Loop Until nodPort Is Nothing Or m_bAbort = True
		End If

		Exit Sub

ErrorHandler:
		strMessage = "AdjustPortsOnBoard"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
ExitHere:
	End Sub

	''' <summary>
	''' Places each device under a board or port node onto nBoardID, with port and circuit taken
	''' from the node text. Nodes named with "N" only add or reset port rows on type-882 boards, and
	''' multi-device ports put their first two devices on circuits 1 and 2. Single devices go to the
	''' parsed port and circuit through AdjustDeviceOnBoard.
	''' </summary>
	Private Sub AdjustDevicesOnBoard(ByRef nodBoard As System.Windows.Forms.TreeNode, _
	 ByVal nBoardID As Short, _
	 ByVal nBoardType As Short)
		On Error GoTo ErrorHandler

		Dim nodDevice As System.Windows.Forms.TreeNode
		Dim strRightClick As String
		Dim nRightClickChars As Short
		Dim nGermanyChars As Short
		Dim nPort As Short
		Dim nCircuit As Short
		Dim nSlot As Short
		Dim strWhere As String
		Dim rpi As DAO.Recordset
		Dim strText As String

		If nodBoard.Nodes.Count <> 0 Then
			nodDevice = nodBoard.FirstNode
			Do
				If nodDevice.Tag <> "" Then
					nRightClickChars = GetHardwareAddressChars(nodDevice.Tag)
					strRightClick = "  (" & Left(nodDevice.Tag, nRightClickChars) & ")"
				Else
					strRightClick = ""
				End If
				' The hardware-address length of the text picks the layout. A length of 2 means
				' the port is the first two characters, and 11 means the port is at characters 7-8
				' and the circuit at 10-11, e.g. "04" and "02" give port 4, circuit 2. Any other
				' length takes the port from 7-8 with circuit 1.
				nGermanyChars = GetHardwareAddressChars(nodDevice.Text)
				If m_strLogFile <> "" Then
					m_ioLogFile.WriteLine("        " & _
					Left(nodDevice.Text, nGermanyChars) & strRightClick & _
					Right(nodDevice.Text, Len(nodDevice.Text) - nGermanyChars))
				End If
				If nGermanyChars = 2 Then
					nPort = CShort(Left(nodDevice.Text, 2))
					nCircuit = 1
				ElseIf nGermanyChars = 11 Then
					' Get port and circuit
					nPort = CShort(Mid(nodDevice.Text, 7, 2))
					nCircuit = CShort(Mid(nodDevice.Text, 10, 2))
				Else
					nPort = CShort(Mid(nodDevice.Text, 7, 2))
					nCircuit = 1
				End If

				If Left(nodDevice.Name, 1) = "N" Then
					' For type-882 multi-device port nodes, a missing PortFolders row is created
					' together with PortsInfo and PortsErrorUpdate rows. An existing port with no
					' PhysicalDevices row is reset by DeleteBRIPort, which keeps its folder.
					If nBoardType = 882 And _
					 IsMultiDevicePort(nodDevice.Name) Then
						' Create PortFolders and PortsInfo entries if the port is missing.
						strWhere = " WHERE [board_id] = " & _
						 CStr(nBoardID) & _
						 " AND   [port] = " & _
						 CStr(nPort)
						rpi = m_dbTarget.OpenRecordset( _
						 "SELECT * FROM [PortFolders]" & strWhere)
						If rpi.EOF Then
							AddPortEntry("PortFolders", nBoardID, nPort)
							AddPortEntry("PortsInfo", nBoardID, nPort)
							AddPortEntry("PortsErrorUpdate", nBoardID, nPort)
						Else
							' Closed before reopening on PhysicalDevices; the Close after the If
							' handles whichever recordset is open.
							rpi.Close()
							rpi = m_dbTarget.OpenRecordset( _
							 "SELECT * FROM [PhysicalDevices] " & strWhere)
							If rpi.EOF Then
								DeleteBRIPort(nBoardID, nPort, False)
							End If
						End If
						rpi.Close()
					End If
				Else
					If IsMultiDevicePort(nodDevice.Name) Then
						' Here the number after the prefix is a row of m_arrMultiDevicePorts, not
						' a device ID.
						nSlot = CShort(Right(nodDevice.Name, Len(nodDevice.Name) - 2))
						' Multiple device processed as separate devices.
						AdjustDeviceOnBoard( _
						 m_arrMultiDevicePorts(nSlot, 0), _
						 nBoardID, _
						 nBoardType, _
						 nPort, _
						 1)
						AdjustDeviceOnBoard( _
						 m_arrMultiDevicePorts(nSlot, 1), _
						 nBoardID, _
						 nBoardType, _
						 nPort, _
						 2)

					Else
						' Single device.
						AdjustDeviceOnBoard( _
						 CInt(Right(nodDevice.Name, _
						  Len(nodDevice.Name) - 2)), _
						 nBoardID, _
						 nBoardType, _
						 nPort, nCircuit)
					End If
				End If
				nodDevice = nodDevice.NextNode
				frMain.IncrementProgress()
			Loop Until nodDevice Is Nothing Or m_bAbort = True
		End If

		Exit Sub

ErrorHandler:
		strText = "AdjustDevicesOnBoard"
		If HandleException(strText) Then
			Resume
		End If
		Resume ExitHere
ExitHere:
	End Sub

	''' <summary>
	''' Moves one device's PhysicalDevices row to the given board, port and circuit. ID 0 is
	''' skipped, and a missing row is reported as non-fatal. On type-882 boards, when circuit 1
	''' moves to a different board or port, the port-level rows are first swapped between the old
	''' and new positions in each port table, so that data follows the device.
	''' </summary>
	Private Sub AdjustDeviceOnBoard(ByVal lDeviceID As Integer, _
	 ByVal nBoardID As Short, _
	 ByVal nBoardType As Short, _
	 ByVal nPort As Short, _
	 ByVal nCircuit As Short)

		On Error GoTo ErrorHandler

		Dim strSQL As String
		Dim rhccd As DAO.Recordset
		Dim rstDeviceType As DAO.Recordset
		Dim strMessage As String
		Dim strExplanation As String

		If lDeviceID = 0 Then Exit Sub

		strSQL = "SELECT * FROM [PhysicalDevices] WHERE [device_id] = " & CStr(lDeviceID)
		rhccd = m_dbTarget.OpenRecordset(strSQL)

		If rhccd.EOF Then
			strMessage = "AdjustDeviceOnBoard: Expected device ID (" & _
			 CStr(lDeviceID) & ") not found in PhysicalDevices table"
			strExplanation = " Please contact Technical Support if this problem continues."
			HandleNonFatalError(strMessage, strExplanation)
		Else
			If rhccd.Fields("board_id").Value <> nBoardID Or _
			 rhccd.Fields("Port").Value <> nPort Then

				rstDeviceType = _
				 m_dbTarget.OpenRecordset( _
				  "SELECT [device_type] FROM [Devices] WHERE [device_id] = " & CStr(lDeviceID))
				rstDeviceType.Close()
				' Only circuit 1 triggers the swap, so a port holding two devices is swapped once,
				' not twice.
				If nBoardType = 882 And _
				 nCircuit = 1 Then
					SwapPort("PortFolders", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("PortsInfo", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("PortsErrorUpdate", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("ISDNPorts", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("BRIPorts", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("BRIDailyErrorCounts", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("BRIHourlyErrorCounts", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("T1CallType", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					SwapPort("BRITei", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
					 nBoardID, nPort)
					' BRIPortsInfo is swapped only when m_nCountry is not 1.
					If m_nCountry <> 1 Then
						SwapPort("BRIPortsInfo", rhccd.Fields("board_id").Value, rhccd.Fields("Port").Value, _
						 nBoardID, nPort)
					End If
				End If
			End If
			' The row is rewritten even when board and port already match, so the circuit is
			' always set.
			rhccd.Edit()
			rhccd.Fields("board_id").Value = nBoardID
			rhccd.Fields("Port").Value = nPort
			rhccd.Fields("Circuit").Value = nCircuit
			rhccd.Update()
		End If
		rhccd.Close()

		Exit Sub

ErrorHandler:
		strMessage = "AdjustDeviceOnBoard"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
ExitHere:
	End Sub

	''' <summary>
	''' Exchanges two ports' rows in strTable, using port 0 on the new board as a holding place.
	''' E.g. for board 3 port 2 and board 5 port 4: rows at 5/4 go to 5/0, rows at 3/2 go to 5/4,
	''' then rows at 5/0 go to 3/2. This requires that no rows sit at port 0 of the new board
	''' beforehand, since the last step moves every such row.
	''' </summary>
	Private Sub SwapPort(ByVal strTable As String, _
	ByVal nOrigBoardID As Short, _
	ByVal nOrigPort As Short, _
	ByVal nNewBoardID As Short, _
	ByVal nNewPort As Short)
		On Error GoTo ErrorHandler

		' First move any existing end point to port 0.
		m_dbTarget.Execute("UPDATE " & strTable & _
		 " SET [port] = 0  WHERE [board_id] = " & CStr(nNewBoardID) & _
		 " AND [port] = " & CStr(nNewPort))
		' Then move the other end point to nNewPort on nNewBoardID.
		m_dbTarget.Execute("UPDATE " & strTable & _
		 " SET [board_id] = " & CStr(nNewBoardID) & _
		 ", [port] = " & CStr(nNewPort) & _
		 " WHERE [board_id] = " & CStr(nOrigBoardID) & _
		 " AND [port] = " & CStr(nOrigPort))

		' Finally set the moved end point to nOrigPort on nOrigBoardID.
		m_dbTarget.Execute("UPDATE " & strTable & _
		 " SET [board_id] = " & CStr(nOrigBoardID) & _
		 ", [port] = " & CStr(nOrigPort) & _
		 " WHERE [board_id] = " & CStr(nNewBoardID) & _
		 " AND [port] = 0")

ExitHere:
		Exit Sub

ErrorHandler:
		Dim strMessage As String = "SwapPort"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere

	End Sub

	''' <summary>
	''' Moves rows from one board and port to another without a swap; rows already at the target
	''' stay, so the target then holds both sets. No matching rows is not an error.
	''' </summary>
	Private Sub AdjustPort(ByVal strTable As String, _
	 ByVal nOrigBoardID As Short, _
	 ByVal nOrigPort As Short, _
	 ByVal nNewBoardID As Short, _
	 ByVal nNewPort As Short)
		On Error GoTo ErrorHandler

		m_dbTarget.Execute("UPDATE " & strTable & _
		 " SET [board_id] = " & CStr(nNewBoardID) & _
		 ", [port] = " & CStr(nNewPort) & _
		 " WHERE [board_id] = " & CStr(nOrigBoardID) & _
		 " AND [port] = " & CStr(nOrigPort))

ExitHere:
		Exit Sub

ErrorHandler:
		Dim strMessage As String = "AdjustPort"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere
	End Sub

	''' <summary>
	''' Turns off automatic reboot on every MaintenanceAVDAP row, clearing each weekday flag and
	''' setting the reboot time to 23.
	''' </summary>
	Private Sub AdjustVMSettings()
		On Error GoTo ErrorHandler

		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_enable_flag] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_time] = 23")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_sunday] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_monday] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_tuesday] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_wednesday] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_thursday] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_friday] = False")
		m_dbTarget.Execute("Update [MaintenanceAVDAP] Set [auto_reboot_saturday] = False")

ExitHere:
		Exit Sub

ErrorHandler:
		Dim strMessage As String = "AdjustVMSettings"
		If HandleException(strMessage) Then
			Resume
		End If
		Resume ExitHere

	End Sub

#End Region

End Class
