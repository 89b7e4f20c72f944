'**************************** Modules and Classes ****************************
' Module Name:	NetworkGroup
' Procedure Name	        Level	Purpose

' DoTask	                Public	-Decides which task is to be performed:
'                                    add, change
' Add_QueryNetworkGroups    Private	Adds network groups to the database
' Change_QueryNetworkGroups Private	Changes or removes network groups
'*****************************************************************************
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access

''' <summary>
''' Exposed to COM under this ProgId. DoTask is its only public entry and reports failure through
''' its return value rather than an exception.
''' </summary>
<ProgId("NetworkGroup_NET.NetworkGroup")> _
Public Class NetworkGroup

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

		' Task 1 adds devices and task 2 changes or deletes one. Any other code raises
		' vbObjectError + 1, which the handler below returns.
		Select Case lTaskId
			Case 1
				Call Add_QueryNetworkGroups(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Call Change_QueryNetworkGroups(dbCurrent, arrTaskData)
			Case Else
				'--- Invalid Task ID specified; raise error ---
				Err.Raise(Number:=vbObjectError + 1, Source:="DBAccessServer.HuntGroup", Description:="Invalid Task ID is specified!")
		End Select

		DoTask = 0 'DBRC_SUCCESS

DoTaskExit:
		Exit Function

DoTaskError:
		'=== Start of error handler for DBAccessServer.NetworkGroup ===
		Call ErrorMessageBox()
		' The helpers set no handler of their own, so their errors also land here. The caller gets
		' the error number instead of 0.
		DoTask = Err.Number
		'=== End of error handler for DBAccessServer.NetworkGroup ===

		Resume DoTaskExit
	End Function

	''' <summary>
	''' Expects a two-dimensional array with one device per row in the first dimension. Counting
	''' from the lower bound of the second dimension, column one holds the device id and column two
	''' the name.
	''' </summary>
	Private Sub Add_QueryNetworkGroups(ByRef dbDatabase As Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		'----------------------------------------------------
		' SUBROUTINE NAME: Add_QueryNetworkGroups
		' FUNCTION:        Add a new device to the resource table
		' INPUTS:          dbDatabase
		'                  arrTaskData
		' OUTPUTS:         none

		'--- Local Variables ---

		Dim nRowCtr As Short 'Loop counter
		Dim lNewRecId As Integer 'DeviceId of newly added device
		Dim lHostAccessDeviceId As Integer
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
			lHostAccessDeviceId = arrTaskData(nRowCtr, nMinRow)
			sName = arrTaskData(nRowCtr, nMinRow + 1)

			'--- Add device to Devices table ---
			lNewRecId = objAddDevices.Add(dbDatabase, lHostAccessDeviceId, nDeviceType, sName)
			'--- Add device ID to Generic table ---
			objAddTable.Add(dbDatabase, "NetworkGroups", lNewRecId)

		Next nRowCtr

		objAddDevices = Nothing

	End Sub

	''' <summary>
	''' Expects a one-dimensional array in which element 0 is the device id and element 2 selects
	''' change or delete.
	''' </summary>
	Private Sub Change_QueryNetworkGroups(ByRef dbDatabase As Dao.Database, ByRef arrTaskData As Object)
		'----------------------------------------------------
		' SUBROUTINE NAME: Change_QueryNetworkGroups
		' FUNCTION:        Change a device in the resource table
		' INPUTS:          dbDatabase
		'                  arrTaskData
		' OUTPUTS:         none

		If VarType(arrTaskData(2)) <> VariantType.Object Then
			' A third element that is not an object, such as a string or a number, means a change.
			' An object, including Nothing, means delete.
			ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			'Clean up Devices Table first
			Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

			Call Del_GenericTable(dbDatabase, "NetworkGroups", arrTaskData(0))
			Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub
End Class
