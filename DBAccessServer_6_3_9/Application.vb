' Adds or changes application-type devices in a DAO database for a numbered task. DoTask chooses
' the path from the task ID. Add tasks go to Add_QueryApplications, which reads per-type counts
' once and then, for each row of the task array, inserts a device, its application row, an
' extension list link and rows that depend on the type. The change task either updates extensions
' or removes the device's rows from many tables. Any error is reported through ErrorMessageBox and
' returned as its number, and success returns 0.
Imports DAO = Microsoft.Office.Interop.Access.Dao

Friend Class Application

	Public Function DoTask(ByRef dbCurrent As DAO.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer

		' Any error in either branch jumps to L1, so the caller gets Err.Number instead of 0.
		On Error GoTo L1
		Select Case lTaskId
			Case TaskIDs.nADD_GWVM, TaskIDs.nADD_VMAIL_USER, TaskIDs.nADD_GWVM_GRPWISE
				Add_QueryApplications(dbCurrent, nDeviceType, arrTaskData)
			Case TaskIDs.nCHANGE_FEATURES
				Change_QueryApplications(dbCurrent, arrTaskData)
			Case Else
				' Unknown task IDs become an error, which returns nDB_ERR_INVALID_TYPE through the
				' L1 handler.
				Err.Raise(nDB_ERR_INVALID_TYPE, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
		End Select

		DoTask = 0
L0:
		Exit Function

L1:
		ErrorMessageBox()
		DoTask = Err.Number
		' Resuming at L0 clears the error state and exits with the error number already stored as
		' the result.
		Resume L0
	End Function

	Private Sub Add_QueryApplications(ByRef dbDatabase As DAO.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)


		Dim nDevicesID As Integer
		Dim nDevTrans As Short
		Dim nGreetings As Short
		Dim nStars As Short
		Dim i As Short, j As Short, k As Short, l As Short
		Dim nAA As Integer
		Dim o As AddDevices
		Dim m As AddApplications
		Dim q As AddDigitTranslation
		Dim p As AddGenericTable
		Dim tbl As AddGenericTable
		Dim stars As AddGenericTable
		Dim starentries As AddGenericTable
		Dim tblAutoListExt As AddGenericTable
		Dim UserListExt As Integer

		q = New AddDigitTranslation
		p = New AddGenericTable

		' Only CRA and STAR devices need these counts from the first record of the meta query.
		' They are the loop bounds for digit translations and STAR entries below.
		If nDeviceType = DEVICE_TYPE_APPLICATION_CRA Or nDeviceType = DEVICE_TYPE_APPLICATION_STAR Then
			Dim myRec As DAO.Recordset
			myRec = dbDatabase.OpenRecordset("QueryMetaDatabaseAVDAP", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
			nDevTrans = myRec.Fields.Item("digit_translation_inputs").Value
			nStars = myRec.Fields.Item("star_entries").Value
			myRec.Close()
			myRec = Nothing
		End If

		o = New AddDevices
		o.Init(dbDatabase)

		m = New AddApplications
		m.Init(dbDatabase)
		tbl = New AddGenericTable

		If nDeviceType = DEVICE_TYPE_APPLICATION_AA Or nDeviceType = DEVICE_TYPE_APPLICATION_CRA Or nDeviceType = DEVICE_TYPE_APPLICATION_VM Then
			' AA devices get 2 and CRA or VM devices get 1. The same value is used for both the
			' day and night greeting rows.
			nGreetings = IIf(nDeviceType = DEVICE_TYPE_APPLICATION_AA, 2, 1)
		End If

		stars = New AddGenericTable
		starentries = New AddGenericTable

		tblAutoListExt = New AddGenericTable

		Dim myRec1 As DAO.Recordset
		myRec1 = dbDatabase.OpenRecordset("QueryAutoExtensionListStation", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
		' The device_id of the first station record. Every device added below is linked to this
		' one extension list.
		UserListExt = myRec1.Fields.Item("device_id").Value
		myRec1.Close()

		' Each first-dimension row is one device. Column j holds the number passed to o.Add and
		' column j+1 holds the name.
		j = LBound(arrTaskData, 2)
		l = UBound(arrTaskData, 2)

		For i = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
			nAA = arrTaskData(i, j)
			Dim strName As String = arrTaskData(i, j + 1)


			'Add Devices
			nDevicesID = o.Add(dbDatabase, nAA, nDeviceType, strName, Nothing, Nothing, Nothing)

			'Add Application
			m.Add(dbDatabase, nDevicesID)

			tblAutoListExt.Add(dbDatabase, "UserExtensionListExtensions", UserListExt, nDevicesID, Nothing)

			If nDeviceType = DEVICE_TYPE_APPLICATION_AA Or nDeviceType = DEVICE_TYPE_APPLICATION_CRA Or nDeviceType = DEVICE_TYPE_APPLICATION_VM Then
				'Add DeviceDayGreetings
				tbl.Add(dbDatabase, "DeviceDayGreetings", nDevicesID, 1, nGreetings)

				'Add DeviceNightGreeting
				tbl.Add(dbDatabase, "DeviceNightGreetings", nDevicesID, 1, nGreetings)
			End If

			If nDeviceType = DEVICE_TYPE_APPLICATION_CRA Then
				'Add CallRoutingAnnouncements
				p.Add(dbDatabase, "CallRoutingAnnouncements", nDevicesID, Nothing, Nothing)

				'Add Digit Translation for LANG_PROMPT
				For k = 1 To nDevTrans
					' Creates entries numbered 1 to nDevTrans. For example, nDevTrans = 3 adds
					' entries 1, 2 and 3 for this device.
					q.Add(dbDatabase, nDevicesID, k)
				Next k
			End If

			If nDeviceType = DEVICE_TYPE_APPLICATION_STAR Then
				'Add STARs
				stars.Add(dbDatabase, "STARs", nDevicesID, Nothing, Nothing)

				'Add all STAR entries
				For k = 1 To nStars
					' Numbered the same way as the digit translations, from 1 to nStars for each
					' STAR device.
					starentries.Add(dbDatabase, "STAREntries", nDevicesID, k, Nothing)
				Next k
			End If

		Next i

		'Cleanup
		o = Nothing
		m = Nothing
		tbl = Nothing
		q = Nothing
		p = Nothing
		stars = Nothing
		starentries = Nothing
		myRec1 = Nothing

	End Sub

	Private Sub Change_QueryApplications(ByRef dbDatabase As DAO.Database, ByRef arrTaskData As Object)
		' A non-object third element carries new extension data. An object there means the device
		' in arrTaskData(0) is to be removed from every listed table.
		If VarType(arrTaskData(2)) <> VariantType.Object Then

			ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))

			ChangeAssociatedMailboxExtensions(dbDatabase, arrTaskData(1), arrTaskData(2))

		Else

			Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

			Del_GenericTable(dbDatabase, "Applications", arrTaskData(0))

			Del_GenericTable(dbDatabase, "Applications_EM", arrTaskData(0))

			Del_GenericTable(dbDatabase, "DeviceDigitTranslation", arrTaskData(0))

			Del_GenericTable(dbDatabase, "CallRoutingAnnouncements", arrTaskData(0))

			Del_GenericTable(dbDatabase, "DeviceDayGreetings", arrTaskData(0))

			Del_GenericTable(dbDatabase, "DeviceNightGreetings", arrTaskData(0))

			Del_GenericTable(dbDatabase, "STARs", arrTaskData(0))

			Del_GenericTable(dbDatabase, "STAREntries", arrTaskData(0))

			Del_GenericTable(dbDatabase, "DeviceDayClassOfServices", arrTaskData(0))

			Del_GenericTable(dbDatabase, "DeviceNightClassOfServices", arrTaskData(0))

			' Associated extension IDs are keyed by arrTaskData(1), not by the device ID used
			' above.
			DeleteAssociatedExtensionIDs(dbDatabase, arrTaskData(1))

			CleanDatabase(dbDatabase, arrTaskData(0), 1)

		End If
	End Sub

End Class
