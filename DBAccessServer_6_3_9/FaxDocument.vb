Imports System.Runtime.InteropServices

''' <summary>
''' This class is public and registered under this ProgId so COM clients can create it by name. Task
''' 1 adds fax documents, and task 2 renames or deletes one.
''' </summary>
<ProgId("FaxDocument_NET.FaxDocument")> _
Public Class FaxDocument

	'------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FaxDocument
	' Method:  Function DoTask( _
	'                       ByRef dbCurrent As Database, _
	'                       ByRef lTaskId As Integer, _
	'                       ByRef nDeviceType As Short, _
	'                       ByRef arrTaskData As Object _
	'          ) As Integer
	'
	' Purpose: handles adding and changing/deleting records of the FaxDocuments table
	'
	' Input Parameters:
	'     ByRef dbCurrent As Database            - A valid reference to the current open Folder
    '     ByRef lTaskId As Integer               - The task ID
	'     ByRef nDeviceType As Short             - The selected Device Type
    '     ByRef arrTaskData As Object            - The data as passed by the call server for this task
	'
	' Return Values:
	'    Returns Integer    - 0 on success, else the error number
	'
	' Externals:   System.Err
	'------------------------------------------------------------------------------------------------------------------
	Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		' Errors from the add or change path, and the invalid task ID raise, land in DO_HANDLER,
		' which shows them to the user.
		On Error GoTo DO_HANDLER
		Select Case lTaskId
			Case 1
				Call Add_QueryFaxDocuments(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Call Change_QueryFaxDocuments(dbCurrent, arrTaskData)
			Case Else
				Err.Raise(-2147221503, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
		End Select
		DoTask = 0
CleanUp: 
		Exit Function
DO_HANDLER: 
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume CleanUp
	End Function
	
	'============================= PRIVATE MEMBERS ============================================================	

	'------------------------------------------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FaxDocument
	' Method:  Sub Add_QueryFaxDocuments( _
	'                       ByRef dbDatabase As Database, _
	'                       ByRef nDeviceType As Short, _
	'                       ByRef arrTaskData As Object _
	'              )
	'
	' Purpose:  Adds fax document records
	'
	' Arguments:
	'   ByRef dbDatabase As Database    - The full database
	'   ByRef nDeviceType As Short      - the device type of the new record
	'   ByRef arrTaskData As Object     - The data passed by the call server for this task
	'
	' Input Parameters:
	'   dbDatabase - database object
	'
	' Externals:
	'------------------------------------------------------------------------------------------------------------------------------------------------------
	Private Sub Add_QueryFaxDocuments(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		Dim nInternalRecordKey As Integer
		Dim nRow As Short
		Dim nRecordKey As Integer
		Dim oAddDevice As AddDevices
		Dim oAddGeneric As AddGenericTable
		Dim nColMin, nColMax As Short
		Dim sName As String

		oAddDevice = New AddDevices
		Call oAddDevice.Init(dbDatabase)
		oAddGeneric = New AddGenericTable

		' Add data is a two-dimensional array with one row per document. The record key is in the
		' first column and the name is in the column after it.
		nColMin = LBound(arrTaskData, 2)
		nColMax = UBound(arrTaskData, 2)
		' nRow is Short, so bounds past 32767 overflow. An error on one row stops the loop, and
		' documents added on earlier rows are kept.
		For nRow = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			'add the device table
			nInternalRecordKey = arrTaskData(nRow, nColMin)
			sName = arrTaskData(nRow, nColMin + 1)
			' The Devices row is added first. Its returned key, not the internal key from the task
			' data, links the FaxDocuments row.
			nRecordKey = oAddDevice.Add(dbDatabase, nInternalRecordKey, nDeviceType, sName)
			Call oAddGeneric.Add(dbDatabase, "FaxDocuments", nRecordKey)
		Next nRow
		oAddDevice = Nothing
		oAddGeneric = Nothing
	End Sub

	'------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FaxDocument
	' Method:  Sub Change_QueryFaxDocuments( _
	'                       ByRef dbDatabase As Database, _
	'                       ByRef arrTaskData As Object _
	'          )
	'
	' Purpose:  Changes or deletes a fax document record
	'
	' Arguments:
	'   ByRef dbDatabase As Database    - The full database
	'   ByRef arrTaskData As Object     - The data passed by the call server for this task
	'
	' Externals:
	'--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
	
	Private Sub Change_QueryFaxDocuments(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
		'see if the name has changed
		If VarType(arrTaskData(2)) <> vbObject Then
			' Element 0 is the record key and element 2 is the new name. When element 2 is an
			' object, the record is deleted instead.
			Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
			'now delete the record and update the index
		Else
			' The Devices row and the FaxDocuments row are removed for the same key before
			' CleanDatabase runs.
			Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "FaxDocuments", arrTaskData(0))
			Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub
End Class
