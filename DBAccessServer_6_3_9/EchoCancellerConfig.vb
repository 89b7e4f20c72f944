' Adds or deletes rows in EchoCancellerConfigurations for task ids 36 and 37, choosing through
' DoTask. Any other id raises vbObjectError + 1. Errors show a message box and come back as
' DoTask's return value.
Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("EchoCancellerConfig_NET.EchoCancellerConfig")> Public Class EchoCancellerConfig

	'
	' Perform a task
	'
	Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
	                       ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
		On Error GoTo Err_

		'Select task to be performed.
		Select Case lTaskId
			Case 36
				Add_EchoCancellerConfigurations(dbCurrent, lFolderType, arrTaskData)
			Case 37
				Delete_EchoCancellerConfigurations(dbCurrent, lFolderType, arrTaskData)
			Case Else
				Err.Raise(vbObjectError + 1, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
		End Select

		DoTask = 0

Exit_:
		Exit Function

Err_:
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume Exit_
	End Function

	Private Sub Add_EchoCancellerConfigurations(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		Dim nIndex As Short
		Dim nEchoCancellerConfigId As Short
		Dim nAddFirstIndex, nAddLastIndex As Short
		Dim aAdd As AddGenericTable
		
		aAdd = New AddGenericTable
		
		'Add All specified Echo Canceller Config
		nAddFirstIndex = LBound(arrTaskData(0))
		nAddLastIndex = UBound(arrTaskData(0))
		' Each entry of arrTaskData(0) is one configuration id and becomes its own row through
		' AddGenericTable, with the remaining arguments set to Nothing.
		For nIndex = nAddFirstIndex To nAddLastIndex
			nEchoCancellerConfigId = arrTaskData(0)(nIndex)
			Call aAdd.Add(dbDatabase, "EchoCancellerConfigurations", nEchoCancellerConfigId, Nothing, Nothing)
		Next nIndex
		
		aAdd = Nothing
	End Sub

	Private Sub Delete_EchoCancellerConfigurations(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		
		' A delete passes the whole arrTaskData, while an add reads only arrTaskData(0), so
		' callers must shape the two requests differently.
		Call Del_GenericTable(dbDatabase, "EchoCancellerConfigurations", arrTaskData)
		
	End Sub
End Class
