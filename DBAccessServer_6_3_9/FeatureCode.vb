''' <summary>
''' Feature codes can only be renamed. Task 2 is the only accepted task, and its delete branch
''' raises an error.
''' </summary>
Friend Class FeatureCode
	
	'------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FeatureCode
	' Method:  Function DoTask( _
	'                       ByRef dbCurrent As Database, _
	'                       ByRef lTaskId As Integer, _
	'                       ByRef nDeviceType As Short, _
	'                       ByRef arrTaskData As Object _
	'          ) As Integer
	'
	' Purpose: handles changing records of feature codes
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
		On Error GoTo DO_HANDLER
		
		' Task 1 is not accepted here, so a request to add a feature code raises the invalid task
		' error, which DO_HANDLER shows to the user.
		Select Case lTaskId
			Case 2
				Call Change_QueryFeatureCodes(dbCurrent, arrTaskData)
			Case Else
				Err.Raise(-2147221503, "DBAccessServer.Keyset", "Invalid task id is specified!")
		End Select
		
		DoTask = 0
CleanUp: 
		Exit Function
		
DO_HANDLER: 
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume CleanUp
	End Function
	
	'----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
	' Member of DBAccessServer.FeatureCode
	' Method:  Sub Change_QueryFeatureCodes( _
	'                       ByRef dbDatabase As Database, _
	'                       ByRef arrTaskData As Object _
	'          )
	'
	' Purpose: Changes a FeatureCode tuple
	'
	' Arguments:
	'   ByRef dbDatabase As Database      - The full database
	'   ByRef arrTaskData As Object       - The data as passed by the call server for this task
	'
	' Externals:
	'-------------------------------------------------------------------------------------------------------------------------------------------------------------------
	Private Sub Change_QueryFeatureCodes(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
		
		'see if the name has changed
		If VarType(arrTaskData(2)) <> vbObject Then
			'the name has changed. pass it to the function. all other updates are internal
			Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
			'else must be deleting record
		Else
			' An object in element 2 marks a delete request. It is refused, and the raise is
			' caught and shown by the handler in DoTask.
			Call Err.Raise(-2147221503, "DBAccessServer.FeatureCode", "Delete operation is not valid for Feature Code!")
		End If
	End Sub
	
End Class
