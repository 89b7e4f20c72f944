Imports System.Runtime.InteropServices

''' <summary>
''' This class is registered under this ProgId for COM creation. Unlike the device classes, it uses
''' task ID 42 to add and 43 to delete.
''' </summary>
<ProgId("FileBasedMOH_NET.FileBasedMOH")> _
Public Class FileBasedMOH
	
	'------------------------------------------------------------------------------------------------------------------------
	' Member of FileBasedMOH
	' Method:  Function DoTask( _
	'                       ByRef dbCurrent As Database, _
	'                       ByRef lTaskId As Integer, _
	'                       ByRef lFolderType As Integer, _
	'                       ByRef arrTaskData As Object _
	'          ) As Integer
	'
	' Purpose: handles Adding and Deleteing requests from the call server for the FILEBASEDMOH data
	'
	' Arguments:
	'          ByRef dbCurrent As Database        - The database to add records to
	'          ByRef lTaskId As Integer           - The action ID for the type of action to take
	'                                                (add/delete)
	'          ByRef lFolderType As Integer       - The desired foldertype. used as an index into the
	'                                                list of valid foldertype
	'          ByRef arrTaskData As Object        - The data as passed by the call server for this task
	'
	' Return Values:
	'   Integer      - 0 on success, else the error number
	'
	' Externals:   System.Err
	'-----------------------------------------------------------------------------------------------------------------------
	Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
		' Errors from either path and the invalid task raise go to DO_HANDLER, which shows them to
		' the user.
		On Error GoTo DO_HANDLER
		Select Case lTaskId
			Case 42
				Call Add_FileBasedMoHs(dbCurrent, lFolderType, arrTaskData)
			Case 43
				Call Delete_FileBasedMoHs(dbCurrent, lFolderType, arrTaskData)
			Case Else
				Err.Raise(-2147221503, "DBAccessServer.FileBasedMOH", "Invalid Task ID is specified!")
		End Select
		DoTask = 0
CleanUp: 
		Exit Function
DO_HANDLER: 
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume CleanUp
	End Function
	
	'================================================== PRIVATE Functions ===================================================
	'------------------------------------------------------------------------------------------------------------------
	' Member of FileBasedMOH
	' Function:  Sub Add_FileBasedMoHs(ByRef dbDatabase As Database, lFolderType As Integer, ByRef arrTaskData As Object)
	'
	' Purpose: Adds information to the FileBasedMOH table
	'
	' Arguments:
	'   ByRef dbDatabase As Database       - The full database
     '   lFolderType As Integer           - The desired foldertype. used as an index into the
     '                                           list of valid foldertype
	'   ByRef arrTaskData As Object       - The data as passed by the call server for this task
	'
	' Externals:  System.Err
	'------------------------------------------------------------------------------------------------------------------
	Private Sub Add_FileBasedMoHs(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		Dim i As Short
		Dim nOption As Short
		Dim nColMin, nColMax As Short
		Dim oAddGeneric As AddGenericTable
		
		oAddGeneric = New AddGenericTable
		
		' For adds, element 0 holds a one-dimensional array of option values, and each value
		' becomes one FileBasedMOH row. A zero-length array adds nothing, since UBound is below
		' LBound.
		nColMin = LBound(arrTaskData(0), 1)
		nColMax = UBound(arrTaskData(0), 1)
		For i = nColMin To nColMax
			' nOption and i are Short, so a value or bound outside -32768 to 32767 raises an
			' overflow and stops the remaining adds. Rows added before that stay.
			nOption = arrTaskData(0)(i)
			Call oAddGeneric.Add(dbDatabase, "FileBasedMOH", nOption)
		Next i
		oAddGeneric = Nothing
	End Sub
	
	'-----------------------------------------------------------------------------------------------------------------
	' Member of FileBasedMOH
	' Function:  Sub Delete_FileBasedMoHs(ByRef dbDatabase As Database, lFolderType As Integer, ByRef arrTaskData As Object)
	'
	' Purpose: Delete information from the FileBasedMOH table
	'
	' Arguments:
	'   ByRef dbDatabase As Database       - The full database
	'   lFolderType As Integer           - The desired foldertype. used as an index into the
    '                                           list of valid foldertype
	'   ByRef arrTaskData As Object       - The data as passed by the call server for this task
	'
	' Externals:  System.Err
	'------------------------------------------------------------------------------------------------------------------
	Private Sub Delete_FileBasedMoHs(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		' For deletes, the whole task data is passed on, not element 0, both to the row delete and
		' to CleanDatabase.
		Call Del_GenericTable(dbDatabase, "FileBasedMOH", arrTaskData)
		Call CleanDatabase(dbDatabase, arrTaskData, 26)
	End Sub
	
End Class
