''' <summary>
''' Runs IP connection query tasks on a DAO database, dispatched by DoTask, which returns the error
''' number, zero on success. Adding walks a two-dimensional task array row by row. Each row creates
''' a device, and the ID it returns keys a physical device, an IP connection and a
''' CallConfigurationsPCMA row; for product version 1 or 5 that last row is adjusted by SQL.
''' Changing either passes the data on to change extensions or, when slot 2 holds an object, deletes
''' the devices from four tables and runs cleanup.
''' </summary>
Friend Class IPConnection


	Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, _
			ByRef arrTaskData As Object) As Integer

		On Error GoTo ErrorHandler
		Select Case lTaskId
			Case DBAccessServer_6_3_9.DefinesConn.ADD_CONN_IP_QUERY
				Call Add_QueryIPConnections(dbCurrent, nDeviceType, arrTaskData)
			Case DBAccessServer_6_3_9.DefinesConn.CHANGE_CONN_IP_QUERY
				Call Change_QueryIPConnections(dbCurrent, arrTaskData, nDeviceType)
			Case Else
				' Raised errors jump to ErrorHandler, so an unknown task ID is returned as
				' vbObjectError + 513 rather than propagated.
				Err.Raise(vbObjectError + 513, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
		End Select

ErrorHandler:
		If Err.Number <> 0 Then
			Call ErrorMessageBox()
		End If
		DoTask = Err.Number

	End Function


	Private Sub Add_QueryIPConnections(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)

    Dim lDeviceID As Integer
    Dim product As Short
    Dim VersionNumber As Short
    Dim nPos1 As Short
    Dim nPos2 As Short
    Dim sName As String
    Dim sqlstring As String
    Dim i As Short
    Dim RtpTos As Short
    Dim RtcpTos As Short
    Dim nPhysicalValue As Short
    Dim lPCMADeviceID As Integer

    Dim deviceData As AddDevices = New AddDevices
    Call deviceData.Init(dbDatabase)
	Dim dataForPCMA As AddIPConnections
	Dim cfgpcma_table2 As AddGenericTable
    Dim physical_table As AddPhysicalDevices = New AddPhysicalDevices

    dataForPCMA = New AddIPConnections()
    Call dataForPCMA.Init(dbDatabase)
    cfgpcma_table2 = New AddGenericTable()

    ' Columns are read relative to the second dimension's lower bound: nPos1 is the device ID, and
    ' offsets 1 to 4 hold the name, RTP TOS, RTCP TOS and physical value.
    nPos1 = LBound(arrTaskData, 2)
    nPos2 = UBound(arrTaskData, 2)

	With dbDatabase.OpenRecordset("VersionDatabase")
		product = .Fields("product").Value
        .Close()
    End With
    VersionNumber = product And &HF

    For i = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)

      lDeviceID = arrTaskData(i, nPos1)
      sName = arrTaskData(i, (nPos1 + 1))
      With deviceData
        ' The ID returned by Add, not the one read from the array, keys every later insert and the
        ' UPDATE for this row.
        lPCMADeviceID = .Add(dbDatabase, lDeviceID, nDeviceType, sName, Nothing, Nothing, Nothing)
      End With
    ' add physical devices
      RtpTos = arrTaskData(i, (nPos1 + 2))
      RtcpTos = arrTaskData(i, (nPos1 + 3))
      nPhysicalValue = arrTaskData(i, (nPos1 + 4))
      physical_table.Add(dbDatabase, lPCMADeviceID, RtpTos, RtcpTos, nPhysicalValue)
    ' add ipconnections
      Call dataForPCMA.Add(dbDatabase, lPCMADeviceID)

    '------------------------ IPCC section -------------------------------------------
      With cfgpcma_table2

        Call .Add(dbDatabase, "CallConfigurationsPCMA", lPCMADeviceID, Nothing, Nothing)
        ' Same low-nibble test as for IPCallConfigurations: version 1 or 5 sets receive_dtmf_level
        ' to 1 on the row just added.
        If VersionNumber = 1 Or VersionNumber = 5 Then
          sqlstring = "UPDATE CallConfigurationsPCMA SET CallConfigurationsPCMA.receive_dtmf_level = 1 "
          sqlstring = sqlstring & "WHERE CallConfigurationsPCMA.device_id = " & CInt(lPCMADeviceID)
          dbDatabase.Execute(sqlstring)
        End If
      End With
        '-----------------------------------------------------------------------------
    Next

    deviceData = Nothing
	physical_table = Nothing
	dataForPCMA = Nothing
	cfgpcma_table2 = Nothing

  End Sub

	Private Sub Change_QueryIPConnections(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
		ByRef arrTaskData As Object, ByRef nDeviceType As Short)

		'Is a device name given?
		If (VarType(arrTaskData(2)) <> vbObject) Then
			Call ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			'Delete old
			Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "PhysicalDevices", arrTaskData(0))
    Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "IPConnections", arrTaskData(0))
    Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "CallConfigurationsPCMA", arrTaskData(0))

      Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)
	End If

    End Sub

  End Class
