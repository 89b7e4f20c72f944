' Adds SIP mailbox devices, changes them and updates their fields in a DAO database, chosen by a
' task id. DoTask sends task 1 to the add path, task 2 to the change path and task 6 to a field
' update. If an error is raised, it shows a message box and returns the error number. Adding
' handles each row of a two-dimensional array: it creates a device through AddDevices and a
' SIPMBDevices row through AddGenericTable, and reads extra SMDI columns only for associated
' mailboxes. Changing either changes the extension or deletes the device from two tables and
' cleans up.
Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Friend access keeps this class inside its assembly, and it has no ProgId, so COM clients cannot
''' create it by name.
''' </summary>
Friend Class SIPMailbox


	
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
    'Comments:         This routine will call upon the various add,
    '                  change or field routines to perform
    '                  the desired task.
    '*****************************************************************
	Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		' Errors from any task routine land in DoTaskError and come back as the return value.
		On Error GoTo DoTaskError
		Select Case lTaskId
			Case 1
				Add_QueryMailboxes(dbCurrent, nDeviceType, arrTaskData)
			Case 2
				Change_QueryMailboxes(dbCurrent, arrTaskData)
            Case 6
                Fields_QueryMailboxes(dbCurrent, arrTaskData)
            Case Else
                ' Any other id, such as 3, raises a custom error that becomes DoTask's return
                ' code.
                Err.Raise(vbObjectError + 1, "DBAccessServer.SIPMailbox", "Invalid Task ID is specified")
		End Select
		
		DoTask = 0
		
DoTaskResume: 
		Exit Function
		
DoTaskError: 
		Call ErrorMessageBox()
		' Err.Number is captured before Resume clears it.
		DoTask = Err.Number
		Resume DoTaskResume
	End Function

    '*****************************************************************
    'Name:             add_querymailboxes
    'Inputs:
    '                  [in] dbdatabase
    '                  [in] ndevicetype
    '                  [in] arrtaskdata
    'Returns:          Nothing
    'Calls:            AddGenericTable
    '                  addDevices
    'Date:             October 28, 1991
    'Change History:
    '                  10/05/99    Changed to support SMDI
	'*****************************************************************
	Private Sub Add_QueryMailboxes(ByRef dbDatabase As Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
		Dim lFirstLoop As Short
		Dim lDeviceId As Integer
        Dim devConnect As AddDevices
        Dim addGeneric As DBAccessServer_6_3_9.AddGenericTable
        ' Create connection information 
        devConnect = New AddDevices
        ' Create record in Connect table 
        devConnect.Init(dbDatabase)
        addGeneric = New DBAccessServer_6_3_9.AddGenericTable()
		Dim nMBNum As Integer
		Dim strMbName As String
        Dim nUserType As Integer
        Dim nFirstDimLBound, nFirstDimUBound, nSecondDimLBound, nSecondDimUBound As Short
        Dim lSMDITime, nIsSMDI As Integer
        Dim strSMDIPort, strSMDIMailboxDN, strSMDIPortID As String
        nFirstDimLBound = LBound(arrTaskData, 1)
        nFirstDimUBound = UBound(arrTaskData, 1)
        nSecondDimLBound = LBound(arrTaskData, 2)
        nSecondDimUBound = UBound(arrTaskData, 2)
		' Each first-dimension row is one mailbox, and columns are counted from the second
		' dimension's lower bound: number, name and user type come first.
		For lFirstLoop = nFirstDimLBound To nFirstDimUBound
			nMBNum = arrTaskData(lFirstLoop, nSecondDimLBound)
            strMbName = arrTaskData(lFirstLoop, nSecondDimLBound + 1)
            nUserType = arrTaskData(lFirstLoop, nSecondDimLBound + 2)
            ' Associated mailboxes read five more columns (offsets 3 to 7), so their rows need at
            ' least eight columns, while other types read only three. With a lower bound of 1, the
            ' SMDI flag comes from column 8.
            If (nDeviceType = DEVICE_TYPE_SIP_ASSOCIATED_MAILBOX) Then
                strSMDIPort = arrTaskData(lFirstLoop, nSecondDimLBound + 3)
                lSMDITime = arrTaskData(lFirstLoop, nSecondDimLBound + 4)
                strSMDIMailboxDN = arrTaskData(lFirstLoop, nSecondDimLBound + 5)
                strSMDIPortID = arrTaskData(lFirstLoop, nSecondDimLBound + 6)
                nIsSMDI = arrTaskData(lFirstLoop, nSecondDimLBound + 7)
                ' The SMDI time, mailbox DN and port id go to AddDevices, and the flag is kept for
                ' the mailbox row.
                lDeviceId = devConnect.Add(dbDatabase, nMBNum, nDeviceType, strMbName, lSMDITime, strSMDIMailboxDN, strSMDIPortID)
            Else
                lDeviceId = devConnect.Add(dbDatabase, nMBNum, nDeviceType, strMbName, Nothing, Nothing, Nothing)
                ' Every mailbox that is not an associated mailbox is stored with an SMDI flag of
                ' 1.
                nIsSMDI = 1
            End If

            ' Create Mailbox record
            addGeneric.Add(dbDatabase, "SIPMBDevices", lDeviceId, nUserType, nIsSMDI)

        Next lFirstLoop
		devConnect = Nothing
		
	End Sub
	
    '*****************************************************************
    'Name:             change_querymailboxes
    'Inputs:
    '                  [in] dbdatabase
    '                  [in] arrtaskdata;
    '
    'Returns:          Nothing
    'Calls:            ChangeExtensions
    '                  Del_GenericTable
    'Date:             Nov 28, 1995
	'*****************************************************************
	Private Sub Change_QueryMailboxes(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
		
        ' Element 2 holds the new extension. When it is an object such as Nothing, the mailbox is
        ' deleted instead. Element 0 is the device id in both branches.
        If VarType(arrTaskData(2)) <> VariantType.Object Then
            ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            ' Deletion removes the Devices and SIPMBDevices rows, then CleanDatabase runs with the
            ' value 1 for that id.
            Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "SIPMBDevices", arrTaskData(0))
            Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If

    End Sub

    ' ------------------------------------------------------------
    '
    '         Name : Fields_QueryMailboxes
    '
    ' ------------------------------------------------------------
    Private Sub Fields_QueryMailboxes(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        ' Elements 0 through 5 are passed in order, so the array must hold at least six elements
        ' or indexing fails into DoTask's handler.
        ChangeExtension.ChangeMailboxFields(dbDatabase, arrTaskData(0), arrTaskData(1), arrTaskData(2), arrTaskData(3), arrTaskData(4), arrTaskData(5))

    End Sub


End Class
' end of file SIPMailbox
