' Applies trunk group tasks sent by the client to an Access database through DAO. DoTask runs the
' add path for task 1 or the change path for task 2. Errors from either path reach its handler,
' which shows a message and returns the error number instead of 0. Adding creates each device
' through AddDevices, then adds a TrunkGroups row, rows for the device type and four outgoing
' access list rows. Changing either renumbers extensions or, for an array of ids, deletes those
' devices' rows across many tables and closes the order gaps left in FacilityGroupOutgoingAccess.
Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("TrunkGroup_NET.TrunkGroup")> Public Class TrunkGroup
	'==============================================================================
	'	Description:		This class is responsible for branching execution of nested tasks
	'						that came from the client.
	'==============================================================================

	Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		On Error GoTo PROC_ERR

		' Only task ids 1 and 2 are handled; any other id raises an error that the handler below
		' turns into the return value.
		Select Case lTaskId
			Case 1
				'
				Add_QueryTrunkGroups(dbCurrent, nDeviceType, arrTaskData)
				'
				'-----------------------------------------------------------------
				'
			Case 2
				'
				Change_QueryTrunkGroups(dbCurrent, arrTaskData)
				'
				'-----------------------------------------------------------------
				'
			Case Else
				'
				Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
				'
				'-----------------------------------------------------------------
				'
		End Select

		DoTask = 0

PROC_EXIT:
		Exit Function

PROC_ERR:

		' The called subs have no handlers of their own, so their errors also land here, and the
		' caller gets either 0 or the error number.
		ErrorMessageBox()
		DoTask = Err.Number
		Resume PROC_EXIT

	End Function

	'****************************************************************************

	Private Sub Add_QueryTrunkGroups(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		Dim dDevice As Integer
		Dim ii As Short
		Dim dCoTrunkGroupId As Integer
		Dim rsTrunkGroup As Recordset

		Dim adTrunks As AddDevices
		adTrunks = New AddDevices
		adTrunks.Init(dbDatabase)

		' Add Trunk Groups
		Dim adTrunkGroupGenTable As AddGenericTable
		adTrunkGroupGenTable = New AddGenericTable

		' Only the first row of this query is read. Its device_id becomes the second key of all
		' four outgoing access list rows added for each new device below. An empty result makes
		' the field read fail, which ends the task through DoTask's handler.
		rsTrunkGroup = dbDatabase.OpenRecordset("QueryAutoExtensionListStation", RecordsetTypeEnum.dbOpenForwardOnly)
		'======================================================
		dCoTrunkGroupId = rsTrunkGroup.Fields("device_id").Value
		rsTrunkGroup.Close()
		'======================================================
		Dim adTrunkGroup As AddGenericTable
		adTrunkGroup = New AddGenericTable

		Dim adTrunkGroupTranslator As AddGenericTable
		adTrunkGroupTranslator = New AddGenericTable

		Dim NodeTrunkGroup As AddNodeTrunkGroups
		NodeTrunkGroup = New AddNodeTrunkGroups

		Dim adTrunkGroupOutgoingAccessList As AddGenericTable
		adTrunkGroupOutgoingAccessList = New AddGenericTable

		Dim lLBound2 As Short
		Dim lUBound2 As Short
		Dim sTrunkGroupName As String
		Dim sSQL As String
		Dim dDeviceId As Integer

		' Get boundaries of array dimension #2
		lLBound2 = LBound(arrTaskData, 2)
		lUBound2 = UBound(arrTaskData, 2)

		' *** Browsing of the array dimension #1 ***
		For ii = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			'
			' prepare next field values
			'
			dDeviceId = arrTaskData(ii, lLBound2)
			sTrunkGroupName = arrTaskData(ii, lLBound2 + 1)

			'
			' *** Add Trunk Group Traces ***
			'
			dDevice = adTrunks.Add(dbDatabase, dDeviceId, nDeviceType, sTrunkGroupName)
			' A device id of 0 lets Devices number the group, so every row below takes the id it got.
			dDeviceId = dDevice

			' *** Add Generic Table ***
			adTrunkGroupGenTable.Add(dbDatabase, "TrunkGroups", dDeviceId)
			' Every type has already received its TrunkGroups row. CO and SIP groups then get a
			' COTrunkGroups row, and any other device type is handled as a node trunk group.
			If nDeviceType = DEVICE_TYPE_CO_TRUNK_GROUP Then
				adTrunkGroup.Add(dbDatabase, "COTrunkGroups", dDeviceId)
			ElseIf (nDeviceType = DEVICE_TYPE_SIP_TRUNK_GROUP) Then
				' SIP groups also get a SIPTranslators row. That row is linked to the device_id
				' from the first row of QueryDefaultNetworkGroup and then given default keep-alive
				' and media settings.
				adTrunkGroup.Add(dbDatabase, "COTrunkGroups", dDeviceId)

				'=======================================================
				adTrunkGroupTranslator.Add(dbDatabase, "SIPTranslators", dDeviceId)
				'=======================================================
				rsTrunkGroup = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", RecordsetTypeEnum.dbOpenForwardOnly)
				'======================================================
				sSQL = "UPDATE SIPTranslators SET network_group_device_id = " & rsTrunkGroup.Fields("device_id").Value & " WHERE device_id = " & dDeviceId
				'======================================================
				dbDatabase.Execute(sSQL)
				rsTrunkGroup.Close()
				'======================================================
				'Set default KPA/Qualify
				Dim rs As Recordset = dbDatabase.OpenRecordset("SELECT * FROM SIPTranslators WHERE device_id = " & dDevice)
				rs.Edit()
				rs.Fields("keep_alive_ping_enabled").Value = True
				rs.Fields("message_waiting_indication_enabled").Value = False
				rs.Fields("early_media_supported").Value = True
				rs.Fields("keep_alive_ping_interval").Value = 60
				rs.Update()
				rs.Close()

			Else
				Dim nFlags As Byte
				Dim nLine As Byte
				' Only this branch reads the third and fourth columns, so rows for CO and SIP
				' groups need only the id and name columns.
				nFlags = arrTaskData(ii, lLBound2 + 2)
				nLine = arrTaskData(ii, lLBound2 + 3)

				'
				' *** Add Node Trunk Group ***
				'
				NodeTrunkGroup.Add(dbDatabase, dDeviceId, nFlags, nLine)

				' *** Update Generic Table ***
				Dim sSQL2 As String
				' This update depends on the TrunkGroups row added before the branch, and it marks
				' the group as allowing ISDN data calls.
				sSQL2 = "UPDATE TrunkGroups SET TrunkGroups.isdn_data_calls_allowed_flag = True "
				sSQL2 = sSQL2 & "WHERE TrunkGroups.device_id = " & dDeviceId
				dbDatabase.Execute(sSQL2)
			End If
			' EmergencyDayOutgoingAccessList
			adTrunkGroupOutgoingAccessList.Add(dbDatabase, "EmergencyDayOutgoingAccessList", dDeviceId, dCoTrunkGroupId)
			' EmergencyNightOutgoingAccessList
			adTrunkGroupOutgoingAccessList.Add(dbDatabase, "EmergencyNightOutgoingAccessList", dDeviceId, dCoTrunkGroupId)
			' TrunkGroupDayOutgoingAccessList
			adTrunkGroupOutgoingAccessList.Add(dbDatabase, "TrunkGroupDayOutgoingAccessList", dDeviceId, dCoTrunkGroupId)
			' TrunkGroupNightOutgoingAccessList
			adTrunkGroupOutgoingAccessList.Add(dbDatabase, "TrunkGroupNightOutgoingAccessList", dDeviceId, dCoTrunkGroupId)
			'
		Next
		adTrunks = Nothing
		adTrunkGroupGenTable = Nothing
		adTrunkGroup = Nothing
		adTrunkGroupTranslator = Nothing
		NodeTrunkGroup = Nothing
		adTrunkGroupOutgoingAccessList = Nothing
	End Sub

	Private Sub Change_QueryTrunkGroups(ByRef dbDatabase As Database, ByRef arrTaskData As Object)

		' arrTaskData is one-dimensional here. A non-object third element is passed with the first
		' element to ChangeExtension.ChangeExtensions. Otherwise the first element is treated as
		' an array of device ids to delete.
		If VarType(arrTaskData(2)) <> VariantType.Object Then
			' -------
			' extension
			' -------
			ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))

		Else

			' The same id array goes to each table in turn. FacilityGroupOutgoingAccess is left to
			' the cleanup below, because its remaining rows need their order renumbered, not just
			' removed.
			Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

			Del_GenericTable(dbDatabase, "TrunkGroups", arrTaskData(0))
			Del_GenericTable(dbDatabase, "COTrunkGroups", arrTaskData(0))
			Del_GenericTable(dbDatabase, "SIPTranslators", arrTaskData(0))
			Del_GenericTable(dbDatabase, "NodeTrunkGroups", arrTaskData(0))

			' ---
			Del_GenericTable(dbDatabase, "TrunkGroupDayOutgoingAccessList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "TrunkGroupNightOutgoingAccessList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "COTrunkGroupAbsorbedPatterns", arrTaskData(0))
			Del_GenericTable(dbDatabase, "COTrunkGroupDayAnswerAccessList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "COTrunkGroupNightAnswerAccessList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "COTrunkGroupDayMultipleRingInList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "COTrunkGroupNightMultipleRingInList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "DeviceDayClassOfServices", arrTaskData(0))
			Del_GenericTable(dbDatabase, "DeviceNightClassOfServices", arrTaskData(0))
			Del_GenericTable(dbDatabase, "EmergencyDayOutgoingAccessList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "EmergencyNightOutgoingAccessList", arrTaskData(0))
			Del_GenericTable(dbDatabase, "SIPAlternateIPAddressFQDN", arrTaskData(0))

			CleanupFacilityGroupOutgoingAccess(dbDatabase, arrTaskData(0))
			CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub

	' --------------------------------------------------------------------------
	Private Sub CleanupFacilityGroupOutgoingAccess(ByRef dbDatabase As Database, ByRef arrIDs As Object)
		'
		Dim rsTable As Recordset
		Dim ii As Integer
		Dim lID As Integer
		Dim lIDIndex As Integer
		Dim bEOF As Boolean
		Dim bMode As Boolean
		Dim sKeyFieldName As String
		Dim nOrder As Short
		Dim lDeviceId As Integer

		' These are the bounds of the id array. Every id is searched for in the single recordset
		' opened below.
		lIDIndex = LBound(arrIDs)
		ii = UBound(arrIDs)

		sKeyFieldName = "device_id"

		' Sorting by facility group and order keeps rows of one group together and in sequence,
		' which the renumbering walk depends on.
		rsTable = dbDatabase.OpenRecordset("SELECT * From FacilityGroupOutgoingAccess " & " ORDER BY FacilityGroupOutgoingAccess.facility_group_id, FacilityGroupOutgoingAccess.order ")

		With rsTable
			For nOrder = lIDIndex To ii
				'
				lID = arrIDs(nOrder)
				bEOF = False
				'
				Do While Not bEOF
					.FindFirst(sKeyFieldName & "= " & lID)
					'
					If .NoMatch = True Then
						'
						' *** value not found ***
						'
						bEOF = True
					Else
						'
						' *** value found ***
						'
						lDeviceId = .Fields(0).Value
						'
						' *** delete current record ***
						'
						.Delete()
						'
						' *** set order ***
						'
						.MoveNext()
						' After the delete, each following row that shares the deleted row's
						' first-field value gets its Order lowered by one. The walk stops at the
						' first row that differs or at the end. Example: orders 1,2,3,4 with order
						' 2 deleted become 1,2,3.
						bMode = False
						Do While Not .EOF And Not bMode
							If .Fields(0).Value = lDeviceId Then
								'
								.Edit()

								.Fields("Order").Value = .Fields("Order").Value - 1
								.Update()
							Else
								bMode = True
							End If
							.MoveNext()
						Loop
					End If
					'
				Loop
			Next
		End With
		rsTable.Close()

	End Sub
End Class
