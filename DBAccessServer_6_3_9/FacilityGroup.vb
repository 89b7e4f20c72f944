''' <summary>
''' Applies call server tasks to facility groups. Task 1 adds groups with their default dial rules,
''' and task 2 renames or deletes one group.
''' </summary>
Friend Class FacilityGroup
	
	'------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FacilityGroup
	' Method:  Function DoTask( _
	'                       ByRef dbCurrent As Database, _
	'                       ByRef lTaskId As Integer, _
	'                       ByRef nDeviceType As Short, _
	'                       ByRef arrTaskData As Object _
	'          ) As Integer
	'
	' Purpose: handles adding and changing/deleting records of the FacilityGroup tables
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
		' Any error raised below, including the invalid task ID, jumps to DO_HANDLER, which shows
		' the error to the user.
		On Error GoTo DO_HANDLER
		Select Case lTaskId
			Case 1
				Call Add_QueryFacilityGroups(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Call Change_QueryFacilityGroups(dbCurrent, arrTaskData)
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
	' Member of DBAccessServer.FacilityGroup
	' Method:  Sub Add_QueryFacilityGroups( _
	'                       ByRef dbDatabase As Database, _
	'                       ByRef nDeviceType As Short, _
	'                       ByRef arrTaskData As Object _
	'              )
	'
	' Purpose:  Adds facility group records with their dial rules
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
	Private Sub Add_QueryFacilityGroups(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		Dim nInternalRecordKey As Integer
		Dim nRow As Short
		Dim nDescriptor As Short
		Dim nRecordKey As Integer
		Dim oAddDevice As AddDevices
		Dim oAddGeneric As AddGenericTable
		Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
		Dim nVersion, nColMin, nColMax As Short
		Dim sName As String
		
		oAddDevice = New AddDevices
		Call oAddDevice.Init(dbDatabase)
		oAddGeneric = New AddGenericTable
		
		' Only the product field of the current VersionDatabase row is read, and the recordset is
		' closed straight after.
		rs = dbDatabase.OpenRecordset("VersionDatabase")
		nVersion = rs.Fields("product").Value
		rs.Close()
		rs = Nothing
		' Only the low four bits of product set the dial rule count. For example, product 35 gives
		' 35 And 15 = 3, so each group gets two rules. Product 32 gives 0, so each group gets
		' four.
		nDescriptor = (nVersion And 15)
		
		' Add data is a two-dimensional array with one row per group. The key is in the first
		' column and the name is in the next, whatever the lower bound.
		nColMin = LBound(arrTaskData, 2)
		nColMax = UBound(arrTaskData, 2)
		' nRow is Short, so row bounds past 32767 raise an overflow. A failing row ends the loop,
		' and groups added on earlier rows stay.
		For nRow = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			'add the device table
			nInternalRecordKey = arrTaskData(nRow, nColMin)
			sName = arrTaskData(nRow, nColMin + 1)
			' The key returned for the new Devices row, not the internal key from the task data,
			' links the dial rule rows.
			nRecordKey = oAddDevice.Add(dbDatabase, nInternalRecordKey, nDeviceType, sName)
			Call oAddGeneric.Add(dbDatabase, "FacilityGroupDialRules", nRecordKey, 1, 1)
			Call oAddGeneric.Add(dbDatabase, "FacilityGroupDialRules", nRecordKey, 2, 2)
			' Every new group gets dial rules 1 and 2. Rules 3 and 4 are added only when the
			' descriptor is 0.
			If nDescriptor = 0 Then
				Call oAddGeneric.Add(dbDatabase, "FacilityGroupDialRules", nRecordKey, 3, 3)
				Call oAddGeneric.Add(dbDatabase, "FacilityGroupDialRules", nRecordKey, 4, 4)
			End If
		Next nRow
		oAddDevice = Nothing
		oAddGeneric = Nothing
	End Sub
	
	'------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FacilityGroup
	' Method:  Sub Change_QueryFacilityGroups( _
	'                       ByRef dbDatabase As Database, _
	'                       ByRef arrTaskData As Object _
	'          )
	'
	' Purpose:  Changes or deletes a facility group record
	'
	' Arguments:
	'   ByRef dbDatabase As Database    - The full database
	'   ByRef arrTaskData As Object     - The data passed by the call server for this task
	'
	' Externals:
	'--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
	
	Private Sub Change_QueryFacilityGroups(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
		'see if the name has changed
		If VarType(arrTaskData(2)) <> vbObject Then
			' Element 0 is the record key and element 2 is the new name. An object in element 2
			' means delete instead.
			Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
            'now delete the record and update the index
		Else
			' Devices, dial rule and outgoing access rows are removed for the same key before
			' CleanDatabase runs.
			Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "FacilityGroupDialRules", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "FacilityGroupOutgoingAccess", arrTaskData(0))
			Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub
End Class
