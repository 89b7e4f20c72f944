'**************************** Modules and Classes ****************************
' Module Name:	Node
' Procedure Name	        Level	Purpose

' DoTask	                Public	-Decides which task is to be performed:
'                                    add, change
' Add_QueryNodes            Private	Adds nodes to the database
' Change_QueryNodes         Private	Changes or removes nodes
'*****************************************************************************
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop.Access

''' <summary>
''' Declared Friend, so it can only be reached from inside this assembly.
''' </summary>
Friend Class Node

	'-------------------------------------------------------------------------------
	'       Name:           DoTask
	'       Inputs:         dbCurrent                   Database to be queried
	'                       lTaskId                     Task ID to be performed
	'                       nDeviceType                 Device type
	'                       arrTaskData                 Task data array
	'       Returns:        lTaskErrCode                Specific task error code
	'       Description:    This function is called upon to perform a database task
	'                       such as add or change.
	'-------------------------------------------------------------------------------
	Public Function DoTask(ByRef dbCurrent As Dao.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		'--- Location for runtime error handler data ---
		On Error GoTo DoTaskError

		' Task 1 adds nodes and task 2 changes or deletes one. Any other code raises vbObjectError
		' + 1, which the handler below returns.
		Select Case lTaskId
			Case 1
				Call Add_QueryNodes(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Call Change_QueryNodes(dbCurrent, arrTaskData)
			Case Else
				'--- Invalid Task ID specified; raise error ---
				Err.Raise(Number:=vbObjectError + 1, Source:="DBAccessServer.HuntGroup", Description:="Invalid Task ID is specified!")
		End Select

		DoTask = 0 'DBRC_SUCCESS

DoTaskExit:
		Exit Function

DoTaskError:
		'=== Start of error handler for DBAccessServer.Node ===
		Call ErrorMessageBox()
		' Errors raised in either helper also arrive here, and their number becomes the return
		' value in place of 0.
		DoTask = Err.Number
		'=== End of error handler for DBAccessServer.Node ===

		Resume DoTaskExit
	End Function

	''' <summary>
	''' Each row in the first dimension is one node, with three columns from the lower bound of the
	''' second dimension: device id, name and device type id.
	''' </summary>
	Private Sub Add_QueryNodes(ByRef dbDatabase As Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		'----------------------------------------------------
		' SUBROUTINE NAME: Add_QueryNodes
		' FUNCTION:        Add a new device to the device set table
		' INPUTS:          dbDatabase, arrTaskData
		' OUTPUTS:         none

		'--- Local Variables ---
		Dim nRowCtr As Short 'Loop counter
		Dim bDeviceTypeId As Byte
		Dim lDeviceID As Integer
		Dim sDeviceName As String
		Dim objAddDevices As AddDevices
		Dim objAddNodes As AddNodes
		Dim rsNetworking As Dao.Recordset
		Dim sSQL As String
		Dim nMinRow As Short 'First row of the array data
		Dim nMaxRow As Short 'Last row of the array data

		Dim nOldestSystemVersion As Short
		Dim nSystemVersion As Short
		Dim lNewRecId As Integer

		objAddDevices = New AddDevices
		Call objAddDevices.Init(dbDatabase)
		objAddNodes = New AddNodes

		'--- Set up the array for adding information to the Devices table ---
		nMinRow = LBound(arrTaskData, 2)
		nMaxRow = UBound(arrTaskData, 2)

		' Only the first row of QueryNetworking is read. An empty result raises an error because
		' there is no current record.
		rsNetworking = dbDatabase.OpenRecordset("QueryNetworking", Dao.RecordsetTypeEnum.dbOpenForwardOnly)
		Try
			nOldestSystemVersion = rsNetworking.Fields("oldest_system_version").Value
		Finally
			rsNetworking.Close()
		End Try

		' And binds tighter than Or, so this reads as 1 to 12 or 15 to 16. For example, 16 gives 2
		' and 14 gives 0. A value below 1 matches neither branch, so 0 is written.
		If nOldestSystemVersion >= 1 And nOldestSystemVersion <= 12 Or nOldestSystemVersion >= 15 And nOldestSystemVersion <= 16 Then
			nSystemVersion = 2
		ElseIf nOldestSystemVersion >= 13 And nOldestSystemVersion <= 14 Or nOldestSystemVersion >= 17 Then
			nSystemVersion = 0
		End If

		For nRowCtr = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			lDeviceID = arrTaskData(nRowCtr, nMinRow)
			sDeviceName = arrTaskData(nRowCtr, nMinRow + 1)
			' Held in a Byte, so a type id outside 0 to 255 raises an overflow error and stops the
			' remaining rows.
			bDeviceTypeId = arrTaskData(nRowCtr, nMinRow + 2)

			'--- Add device to Devices table ---
			lNewRecId = objAddDevices.Add(dbDatabase, lDeviceID, nDeviceType, sDeviceName, lDeviceID)
			Call objAddNodes.Add(dbDatabase, lNewRecId, bDeviceTypeId)

			' Runs after AddNodes so the Nodes row exists, and is keyed by the new Devices record
			' id.
			sSQL = "UPDATE Nodes SET Nodes.node_current_system_version = " & CStr(nSystemVersion)
			sSQL = sSQL & " WHERE Nodes.device_id = " & CStr(lNewRecId)
			Call dbDatabase.Execute(sSQL)
		Next nRowCtr

		objAddDevices = Nothing
	End Sub

	Private Sub Change_QueryNodes(ByRef dbDatabase As Dao.Database, ByRef arrTaskData As Object)
		'----------------------------------------------------
		' SUBROUTINE NAME: Change_QueryNodes
		' FUNCTION:        Change a device in the device set table
		' INPUTS:          dbDatabase
		'                  arrTaskData
		' OUTPUTS:         none

		If VarType(arrTaskData(2)) <> VariantType.Object Then
			ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			'Clean up Devices Table first
			Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "Nodes", arrTaskData(0))
			' The node's trunk group links are removed together with the node.
			Call Del_GenericTable(dbDatabase, "NodeNodeTrunkGroups", arrTaskData(0))
			Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub
End Class
