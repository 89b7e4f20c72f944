Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access
<ProgId("SystemAccount_NET.SystemAccount")>
Public Class SystemAccount
	
	Function DoTask(ByRef dbCurrent As Dao.Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
		'************************************************************************
		'Task: Provide database access
		'Input: dbCurrent    - is in access(DAO) database.
		'       lTaskId      - the task to perform (50 = add, 51 = delete).
		'       lFolderType  - type of folder which is equivalent to a table in the dbCurrent database
		'       arrTaskData  - the data to be add
		'Output: None
		'Return:  Error Code or 0 for no error
		'************************************************************************
		
		On Error GoTo DoTask_Err
		
		Select Case lTaskId
			Case 50
				Call Add_SystemAccount(dbCurrent, lFolderType, arrTaskData)
			Case 51
				Call Delete_SystemAccount(dbCurrent, lFolderType, arrTaskData)
			Case Else
				' Any task code other than 50 or 51 raises here, so the handler below shows the
				' message box.
				Err.Raise(-2147221503, "DBAccessServer.SystemAccount", "Invalid Task ID is specified!")
		End Select
		
		'Make sure there is no error return to the calling routine
		DoTask = 0
		
DoTask_Exit: 
		Exit Function
		
DoTask_Err: 
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume DoTask_Exit
		
	End Function
	
	Private Sub Add_SystemAccount(ByRef dbDatabase As Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		
		Dim lDataSetIdx As Short, iDataIdx As Short, lUBound As Short
		Dim arrData As Short
		Dim adtTable As AddGenericTable
		
		adtTable = New AddGenericTable()
		
		' Only element 0 of arrTaskData is read, and it must itself be an array. Each of its
		' entries becomes one PasswordsSystem row.
		iDataIdx = LBound(arrTaskData(0))
		lUBound = UBound(arrTaskData(0))
		
		For lDataSetIdx = iDataIdx To lUBound
			arrData = arrTaskData(0)(lDataSetIdx)
			Call adtTable.Add(dbDatabase, "PasswordsSystem", arrData, Nothing, Nothing)
		Next 
		
		adtTable = Nothing
	End Sub
	
	Private Sub Delete_SystemAccount(ByRef dbDatabase As Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		
		' An error while deleting skips the cleanup and goes straight to the handler in DoTask.
		Call Del_GenericTable(dbDatabase, "PasswordsSystem", arrTaskData)
		Call CleanDatabase(dbDatabase, arrTaskData, 5)
		
	End Sub
End Class
