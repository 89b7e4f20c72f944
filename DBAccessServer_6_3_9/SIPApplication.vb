' Adds and changes SIP voice-mail application devices in a DAO database, chosen by a numeric task
' id. DoTask sends task 1 to the add path and task 2 to the change path. If an error is raised, it
' shows a message box and returns the error number. The add path reads the primary attendant once.
' Then, for each row of a two-dimensional array, it creates a device through AddDevices, a
' SIPDevices row and a SIPVMApps row keyed by the new device id. The change path either changes
' the extension or deletes the device and cleans up.
Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("SIPApplication_NET.SIPApplication")> _
Public Class SIPApplication
	'*****************************************************************
    'Name:             dotask
    'Inputs:
    '                  [in] dbcurrent
    '                  [in] lTaskId
    '                  [in] nDeviceType
    '                  [in,out] arrTaskData;
    'Returns:          Error Code (0 if success)
    'Calls:            Various Subroutines
    'Date:             May 27, 1992
    'Comments:         This routine will call upon the various add
    '                  or change routines to perform the desired task.
    '*****************************************************************
	Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		' Any error raised below, including one from the called routines, jumps to DoTaskError, so
		' callers get an error code instead of an exception.
		On Error GoTo DoTaskError
		Select Case lTaskId
			Case 1
				Add_QueryApplications(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Change_QueryApplications(dbCurrent, arrTaskData)
			Case Else
				' Any id other than 1 or 2 raises a custom error, and the handler returns it as
				' vbObjectError + 1.
				Err.Raise(vbObjectError + 1, "DBAccessServer.SIPApplication", "Invalid Task ID is specified")
		End Select
		
		DoTask = 0
		
DoTaskResume: 
		Exit Function
		
DoTaskError: 
		Call ErrorMessageBox()
		' Err.Number is read before Resume, because Resume clears the Err object.
		DoTask = Err.Number
		Resume DoTaskResume
	End Function
	
	'*****************************************************************
    'Name:             add_queryapplications
    'Inputs:
    '                  [in] dbdatabase
    '                  [in] ndevicetype
    '                  [in] arrtaskdata
    '
    'Returns:          Nothing
    'Calls:            AddGenericTable
    '                  addDevices
    'Date:             October 28, 1991
    '*****************************************************************
	Private Sub Add_QueryApplications(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		Dim lFirstLoop As Short
		Dim lDeviceId As Integer
		Dim devConnect As AddDevices
		Dim addGeneric As AddGenericTable
        Dim rtRecords As Recordset
        Dim rtSIPVMApps As Recordset
        Dim nDeviceNum As Integer
        ' set up attendent
        Dim lAttendent As Integer
        ' Only the current record of QueryPrimaryDevices is read, and its attendant id is reused
        ' for every new SIPVMApps row; an empty result fails here and goes to DoTask's handler.
        rtRecords = dbDatabase.OpenRecordset("QueryPrimaryDevices", RecordsetTypeEnum.dbOpenForwardOnly)
        lAttendent = rtRecords.Fields("primary_attendant_device_id").Value
        rtRecords.Close()
        rtRecords = Nothing
        ' Create connection information 
        devConnect = New AddDevices
        ' Create record in Connect table 
        devConnect.Init(dbDatabase)
        addGeneric = New AddGenericTable()
        Dim strMbName As String
        Dim nUserType As Integer
        Dim nFirstDimLBound, nFirstDimUBound, nSecondDimLBound, nSecondDimUBound As Short
        nFirstDimLBound = LBound(arrTaskData, 1)
        nFirstDimUBound = UBound(arrTaskData, 1)
        nSecondDimLBound = LBound(arrTaskData, 2)
        nSecondDimUBound = UBound(arrTaskData, 2)
        ' Each first-dimension row is one device, with columns read relative to the second
        ' dimension's lower bound: number, name, user type. For example, a 0-based 2x3 array adds
        ' two devices from columns 0, 1 and 2.
        For lFirstLoop = nFirstDimLBound To nFirstDimUBound
            nDeviceNum = arrTaskData(lFirstLoop, nSecondDimLBound)
            strMbName = arrTaskData(lFirstLoop, nSecondDimLBound + 1)
            nUserType = arrTaskData(lFirstLoop, nSecondDimLBound + 2)
            ' The id returned here keys both the SIPDevices row and the SIPVMApps row that follow.
            lDeviceId = devConnect.Add(dbDatabase, nDeviceNum, nDeviceType, strMbName, Nothing, Nothing, Nothing)
            addGeneric.Add(dbDatabase, "SIPDevices", lDeviceId, nUserType, Nothing)
            ' add data to SIPVMApps table
            rtSIPVMApps = dbDatabase.OpenRecordset("SIPVMApps", RecordsetTypeEnum.dbOpenTable, RecordsetOptionEnum.dbAppendOnly)
            With rtSIPVMApps
                .AddNew()
                .Fields("sip_vm_device_id").Value = CInt(lDeviceId)
                ' The transfer-recall destination starts out as the new device itself.
                .Fields("transfer_recall_destination_device_id").Value = CInt(lDeviceId)
                .Fields("attendant_device_id").Value = CInt(lAttendent)
                ' Only the SIP voice-mail type sets prompt_for_mb_on_xfr; other types leave the
                ' field at its table default.
                If nDeviceType = DEVICE_TYPE_SIP_VOICE_MAIL Then
                    .Fields("prompt_for_mb_on_xfr").Value = True
                End If
                .Update(UpdateTypeEnum.dbUpdateRegular, False)
                .Close()
            End With
        Next lFirstLoop
        rtSIPVMApps = Nothing
		devConnect = Nothing
		
	End Sub
	
    '*****************************************************************
    'Name:             change_queryapplications
    'Inputs:
    '                  [in] dbdatabase
    '                  [in] arrtaskdata;
    '
    'Returns:          Nothing
    'Calls:            ChangeExtensions
    '                  Del_GenericTable
    'Date:             Nov 28, 1995
    '*****************************************************************
	
    Private Sub Change_QueryApplications(ByRef dbDatabase As Database, ByRef arrTaskData As Object)

        ' Element 2 holds the new extension. When it is an object such as Nothing, the device is
        ' deleted instead. Element 0 is the device id in both branches.
        If VarType(arrTaskData(2)) <> VariantType.Object Then
            ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            ' The device's rows are removed from Devices, SIPDevices and SIPVMApps before
            ' CleanDatabase runs with the value 1 for the same id.
            Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "SIPDevices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "SIPVMApps", arrTaskData(0))
            Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If

    End Sub
End Class

' end of file SIPApplication
