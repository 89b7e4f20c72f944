Imports System.Runtime.InteropServices
Imports Access = Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Exposes the class to COM clients under this ProgId.
''' </summary>
<ProgId("MoHProfile_NET.MoHProfile")>
Public Class MoHProfile
	
	Public Function DoTask(ByRef dbCurrent As Access.Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
		
		On Error GoTo ErrorHandler
        ' Returns 0 on success. On any error the message box is shown and Err.Number is returned;
        ' an unknown task code gives vbObjectError + 513.
        Select Case (lTaskId)
		        
            Case DBAccessTaskIDEnum.Add_MusicOnHoldProfiles
                Add_MoHProfiles(dbCurrent, lFolderType, arrTaskData)
		    
            Case DBAccessTaskIDEnum.Del_MusicOnHoldProfiles
                Delete_MoHProfiles(dbCurrent, lFolderType, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 512 + 1, "DBAccessServer.MoHProfile", "Invalid Task ID is specified!")
		End Select
	        DoTask = 0
Cleanup: 
	        Exit Function
	        
ErrorHandler: 
            ErrorMessageBox()
			
				' REturn with error
				DoTask = Err.Number
				Resume Cleanup
    End Function
    Private Sub Add_MoHProfiles(ByRef dbDatabase As Access.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' //////////////////////////////////////////////////////
        '
        ' Summary: Add_MoHProfiles - Adds the mohprofiles to the metabase.
        '
        ' In : RefPtr to DB obj
        '      Folder type
        '      Array of the profiles names
        '
        ' Notes/Problems : MoHprofiles received are in a 2D array where the first index
        '               is unused. Dunno why :)
        '                
        ' ///////////////////////////////////////////////////////

        Dim nProfileID As Short
        Dim nCount As Short
        Dim nStart As Short
        Dim nNumber As Short
        Dim oAddGeneric As AddGenericTable
        
        ' Create needed object for adding records
        oAddGeneric = New AddGenericTable
        
        'Get the bounds of the array
        nStart = LBound(arrTaskData(0), 1)
        ' Only element 0 is read: a 1-D array of profile ids. Any other elements are ignored.
        nNumber = UBound(arrTaskData(0), 1)
        
        ' Enumerate the array, add profiles
        For nCount = nStart To nNumber
            ' get the profile ID
            nProfileID = arrTaskData(0)(nCount)
            
            'With the profileid, add the musiconhold profile table
            oAddGeneric.Add(dbDatabase, "MusicOnHoldProfiles", nProfileID)
        Next nCount
        
        ' Cleanup
        oAddGeneric = Nothing
    End Sub
    Private Sub Delete_MoHProfiles(ByRef dbDatabase As Access.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' //////////////////////////////////////////////////////
        '
        ' Summary: Del_MoHProfiles - Delete the mohprofiles from the metabase.
        '
        ' In : RefPtr to DB obj
        '      ProfileID
        '                
        ' ///////////////////////////////////////////////////////

        Del_GenericTable(dbDatabase, "MusicOnHoldProfiles", arrTaskData)
        'Cleanup any unusued entries in devices tn and mwiprofilevmg table
        CleanDatabase(dbDatabase, arrTaskData, 25)
    End Sub
End Class
