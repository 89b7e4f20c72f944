'**************************** Modules and Classes ****************************
' Module Name:	NodeAVDAP
' Procedure Name	        Level	Purpose

' DoTask	                Public	-Decides which task is to be performed:
'                                    add, change
' Add_QueryNodesAVDAP       Private	Adds AVDAP nodes to the database
' Change_QueryNodesAVDAP    Private	Changes or removes AVDAP nodes
'*****************************************************************************
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access

''' <summary>
''' Exposed to COM under this ProgId. DoTask returns 0 on success and the error number on failure.
''' </summary>
<ProgId("NodeAVDAP_NET.NodeAVDAP")> _
Public Class NodeAVDAP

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

		' Task 1 adds AVDAP nodes and task 2 changes or deletes one. Any other code raises
		' vbObjectError + 1.
		Select Case lTaskId
			Case 1
				Call Add_QueryNodesAVDAP(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Call Change_QueryNodesAVDAP(dbCurrent, arrTaskData)
			Case Else
				'--- Invalid Task ID specified; raise error ---
				Err.Raise(Number:=vbObjectError + 1, Source:="DBAccessServer.HuntGroup", Description:="Invalid Task ID is specified!")
		End Select

		DoTask = 0 'DBRC_SUCCESS

DoTaskExit:
		Exit Function

DoTaskError:
		'=== Start of error handler for DBAccessServer.NodeAVDAP ===
		Call ErrorMessageBox()
		DoTask = Err.Number
		'=== End of error handler for DBAccessServer.NodeAVDAP ===

		Resume DoTaskExit
	End Function

	''' <summary>
	''' Rows are added one at a time. An error in a row stops the loop, and rows already written are
	''' not undone here.
	''' </summary>
	Private Sub Add_QueryNodesAVDAP(ByRef dbDatabase As Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		'----------------------------------------------------
		' SUBROUTINE NAME: Add_QueryNodesAVDAP
		' FUNCTION:        Add a new device to the device set table
		' INPUTS:          dbDatabase
		'                  arrTaskData
		' OUTPUTS:         none

		'--- Local Variables ---

		Dim nRowCtr As Short 'Loop counter
		' Holds the id returned by AddDevices.Add. This id, not the one from the task data, is
		' written to NodesAVDAP.
		Dim lNewRecId As Integer 'DeviceId of newly added device
		Dim lNodeAVDAPId As Integer
		Dim objAddDevices As AddDevices
		Dim objAddTable As AddGenericTable
		Dim nMinRow As Short 'First row of the array data
		Dim nMaxRow As Short 'Last row of the array data

		objAddDevices = New AddDevices
		Call objAddDevices.Init(dbDatabase)
		objAddTable = New AddGenericTable

		'--- Set up the array for adding information to the Devices table ---
		nMinRow = LBound(arrTaskData, 2)
		nMaxRow = UBound(arrTaskData, 2)

		Dim sName As String
		For nRowCtr = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			lNodeAVDAPId = arrTaskData(nRowCtr, nMinRow)
			sName = arrTaskData(nRowCtr, nMinRow + 1)

			'--- Add device to Devices table ---
			lNewRecId = objAddDevices.Add(dbDatabase, lNodeAVDAPId, nDeviceType, sName)
			'--- Add device ID to Generic table ---
			objAddTable.Add(dbDatabase, "NodesAVDAP", lNewRecId)

		Next nRowCtr

		objAddDevices = Nothing
		objAddTable = Nothing

	End Sub

	''' <summary>
	''' Element 0 is the device id. An object in element 2, including Nothing, means delete; any
	''' other value is passed on as a change.
	''' </summary>
	Private Sub Change_QueryNodesAVDAP(ByRef dbDatabase As Dao.Database, ByRef arrTaskData As Object)
		'----------------------------------------------------
		' SUBROUTINE NAME: Change_QueryNodesAVDAP
		' FUNCTION:        Change a device in the device set table
		' INPUTS:          dbDatabase
		'                  arrTaskData
		' OUTPUTS:         none

		If VarType(arrTaskData(2)) <> VariantType.Object Then
			ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			'Clean up Devices Table first
			Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

			Call Del_GenericTable(dbDatabase, "NodesAVDAP", arrTaskData(0))
			Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub
End Class
