' Creates and changes IP connection group devices in a DAO database, with DoTask as the entry
' point that picks the add or change routine from a numeric task id. The add routine reads a
' product value and one auto-extension device id once. It then creates one device per row of the
' task array. For each device it adds rows to the call configuration, node and four outgoing
' access list tables. The change routine either hands the device to ChangeExtension or deletes its
' rows from those same tables and cleans up.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<ProgId("IPConnectionGroup_NET.IPConnectionGroup")> Public Class IPConnectionGroup
	
	''' <summary>
	''' Task 1 adds devices and task 2 changes or deletes one. The function returns 0 on success or
	''' the raised error number, because errors from either routine propagate back to this handler.
	''' </summary>
	Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		
		'the arrTaskData is a 2D array that is defined on the session layer
		
		On Error GoTo ErrorHandler
		
		Select Case lTaskId
			Case 1
				Add_QueryIPConnectionGroups(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Change_QueryIPConnectionGroups(dbCurrent, arrTaskData)
			Case Else
				' Any task id other than 1 or 2 raises here and is reported through ErrorHandler
				' like any other failure.
				Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
		End Select
		
		DoTask = 0
NormalReturn: 
		Exit Function
		
ErrorHandler: 
		ErrorMessageBox()
		DoTask = Err.Number
		Resume NormalReturn
	End Function
	
	Private Sub Add_QueryIPConnectionGroups(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		
		Dim i, j As Short
		Dim lDeviceId As Integer
		Dim lDeviceType As Integer
		Dim sName As String
		Dim AddDevices As AddDevices
		Dim lNumber As Integer
		Dim AddCallConfigurationsIP As AddGenericTable
		Dim AddNodeIPConnectionGroup As AddGenericTable
		Dim ITEMS_BEGINNING, ITEMS_END As Short
		Dim lAutoExtensionID As Integer
		Dim SizeDatabase As Short
		Dim EmergencyListStation As AddGenericTable
		Dim rsListStation As Microsoft.Office.Interop.Access.Dao.Recordset
		Dim rsDatabase As Microsoft.Office.Interop.Access.Dao.Recordset
		
		AddDevices = New AddDevices
		AddDevices.Init(dbDatabase)
		AddCallConfigurationsIP = New AddGenericTable
		AddNodeIPConnectionGroup = New AddGenericTable

        rsDatabase = dbDatabase.OpenRecordset("VersionDatabase")
        SizeDatabase = rsDatabase.Fields("product").Value
        rsDatabase.Close()
        rsDatabase = Nothing

        ' Only the low four bits of the product value are kept, so a product of &H21 (33) gives j
        ' = 1 and enables the extra update below.
        j = SizeDatabase And &HF

		EmergencyListStation = New AddGenericTable
		
		rsListStation = dbDatabase.OpenRecordset("QueryAutoExtensionListStation", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
		
		Try
			' Only the first record's device_id is read. If the query returns no rows, the read
			' raises; Finally still closes the recordset, and the error reaches DoTask.
			lAutoExtensionID = rsListStation.Fields("device_id").Value
		Finally
			rsListStation.Close()
		End Try
		
		' Each row of the task array holds device type, name and number in its first three
		' columns, counted from the second dimension's lower bound. The loop counters are Short,
		' so row indexes must stay within Short range.
		ITEMS_BEGINNING = LBound(arrTaskData, 2)
		ITEMS_END = UBound(arrTaskData, 2)
		For i = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			lDeviceType = arrTaskData(i, ITEMS_BEGINNING)
			sName = arrTaskData(i, ITEMS_BEGINNING + 1)
			lNumber = arrTaskData(i, ITEMS_BEGINNING + 2)
			' The device must be created first because its returned id keys every table row added
			' for it in this iteration.
			lDeviceId = AddDevices.Add(dbDatabase, lDeviceType, nDeviceType, sName, lNumber)
            AddCallConfigurationsIP.Add(dbDatabase, "CallConfigurationsIP", lDeviceId)
            AddNodeIPConnectionGroup.Add(dbDatabase, "NodeIPConnectionGroup", lDeviceId)
            ' All four access lists receive the same auto-extension id read before the loop.
            EmergencyListStation.Add(dbDatabase, "EmergencyDayOutgoingAccessList", lDeviceId, lAutoExtensionID)
            EmergencyListStation.Add(dbDatabase, "EmergencyNightOutgoingAccessList", lDeviceId, lAutoExtensionID)
            EmergencyListStation.Add(dbDatabase, "TrunkGroupDayOutgoingAccessList", lDeviceId, lAutoExtensionID)
            EmergencyListStation.Add(dbDatabase, "TrunkGroupNightOutgoingAccessList", lDeviceId, lAutoExtensionID)
            Dim strSql As String
            ' The update applies to every row when j = 1, otherwise only to the row at index 5. It
            ' runs after this device's CallConfigurationsIP row was added, so the row it targets
            ' already exists.
            If (j = 1) Or (i = 5) Then
                strSql = "UPDATE CallConfigurationsIP SET CallConfigurationsIP.transmit_dtmf_level = 2, CallConfigurationsIP.fax_encoding_setting = 1 "
                strSql = strSql + "WHERE CallConfigurationsIP.device_id = " & CStr(lDeviceId)
                dbDatabase.Execute(strSql)
            End If
		Next 
		
		AddDevices = Nothing
		AddCallConfigurationsIP = Nothing
		AddNodeIPConnectionGroup = Nothing
		EmergencyListStation = Nothing
		rsListStation = Nothing
		
	End Sub
	
	
	Private Sub Change_QueryIPConnectionGroups(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
		
		' Here arrTaskData is indexed as a one-dimensional array. Element 0 identifies the device,
		' and element 2 decides between changing the extension and deleting the device when it
		' holds an object.
		If VarType(arrTaskData(2)) <> vbObject Then
			ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			AddDeleteGeneric.Del_GenericTable(dbDatabase, "CallConfigurationsIP", arrTaskData(0))
			AddDeleteGeneric.Del_GenericTable(dbDatabase, "NodeIPConnectionGroup", arrTaskData(0))
            AddDeleteGeneric.Del_GenericTable(dbDatabase, "EmergencyDayOutgoingAccessList", arrTaskData(0))
            AddDeleteGeneric.Del_GenericTable(dbDatabase, "EmergencyNightOutgoingAccessList", arrTaskData(0))
            AddDeleteGeneric.Del_GenericTable(dbDatabase, "TrunkGroupDayOutgoingAccessList", arrTaskData(0))
            AddDeleteGeneric.Del_GenericTable(dbDatabase, "TrunkGroupNightOutgoingAccessList", arrTaskData(0))
            ' Cleanup runs only after all seven per-device tables have been cleared, with mode 1.
            Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
		
	End Sub
End Class
