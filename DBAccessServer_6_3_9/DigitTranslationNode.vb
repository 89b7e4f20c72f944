Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("DigitTranslationNode_NET.DigitTranslationNode")> Public Class DigitTranslationNode

	'
	' Perform a task
	'
	Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
	                       ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		' Any error, including an unknown task ID, is shown to the user and its number returned; 0
		' means the task completed.
		On Error GoTo Err_

		'Select task to be performed.
		Select Case lTaskId
			Case 1
				Call Add_QueryDigitTranslationNodes(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Call Change_QueryDigitTranslationNodes(dbCurrent, arrTaskData)
			Case Else
				Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
		End Select

		DoTask = 0

Exit_:
		Exit Function

Err_:
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume Exit_
	End Function

	Private Sub Add_QueryDigitTranslationNodes(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		Dim nIndex, nDTIndex As Short
        Dim DigitTransQueryNodeID As Integer
		Dim nDigitTransNodesCnt As Short 'nDigitTransNodesCnt 1 based
		Dim lFirstIndex, lLastIndex As Short
		Dim DigitTransDeviceID As Integer
		Dim aDigitTransDeviceName As String
		Dim apSq As Recordset
		Dim aDTAdd As AddDigitTranslation
		Dim aDevAdd As AddDevices
		
		'Retrieve how many Digit Translation Nodes we have to add for each Query Node
		apSq = dbDatabase.OpenRecordset("QueryMetaDatabaseAVDAP", RecordsetTypeEnum.dbOpenForwardOnly)
		' Only the first record is read; if the table is empty this fails and DoTask reports the
		' error.
		nDigitTransNodesCnt = apSq.Fields("digit_translation_inputs").Value
		apSq.Close()
		apSq = Nothing
		
		aDTAdd = New AddDigitTranslation
		aDevAdd = New AddDevices
		aDevAdd.Init(dbDatabase)
		
		lFirstIndex = LBound(arrTaskData, 2)
		lLastIndex = UBound(arrTaskData, 2)
		
		' In each row, the first column holds the query node ID and the next column holds the
		' device name.
		For nIndex = LBound(arrTaskData, 1) To UBound(arrTaskData, 1) 'For All specified Query Nodes
			DigitTransQueryNodeID = arrTaskData(nIndex, lFirstIndex)
			aDigitTransDeviceName = arrTaskData(nIndex, lFirstIndex + 1)
			
			DigitTransDeviceID = aDevAdd.Add(dbDatabase, DigitTransQueryNodeID, nDeviceType, aDigitTransDeviceName, Nothing, Nothing, Nothing)
			
			' Node numbers start at 1; a count of zero or less adds no translation nodes.
			For nDTIndex = 1 To nDigitTransNodesCnt 'For all Digit Translation Nodes for the specified Query Node
				aDTAdd.Add(dbDatabase, DigitTransDeviceID, nDTIndex)
			Next nDTIndex
		Next nIndex
		
		aDevAdd = Nothing
		aDTAdd = Nothing
	End Sub
	Private Sub Change_QueryDigitTranslationNodes(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
		
		' A value that is not an object reference means rename; an object such as Nothing means
		' delete the devices and their digit-translation rows.
		If (VarType(arrTaskData(2)) <> Microsoft.VisualBasic.VariantType.Object) Then
			'Change the Name of Digit Translation Query Devices
			Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			'Delete Existing Devices
			Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			
			'Delete Existing Digit Translation Device
			Del_GenericTable(dbDatabase, "DeviceDigitTranslation", arrTaskData(0))
			
			Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub

End Class
