' Routes mailbox database tasks, chosen by task ID, to private routines. These routines add
' mailbox devices, change or delete a mailbox, update its fields, and add or remove local mailbox
' cascade levels. DoTask is the only public entry point. Each routine raises errors instead of
' returning a code, and DoTask turns that into 0 or an error number. Every routine reads the
' untyped arrTaskData by fixed positions, so the caller's array layout must match the task ID.
Imports Access = Microsoft.Office.Interop.Access.Dao

Friend Class Mailbox
	
	Public Function DoTask(ByRef dbCurrent As Access.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
		' Any error raised by a routine below, including an invalid task ID, jumps to
		' ErrorHandler. Nothing here rolls back rows that were written before the error.
		On Error GoTo ErrorHandler
		
        Select Case (lTaskId)
            Case DBAccessTaskIDEnum.Add_QueryMailboxes
                Add_QueryMailboxes(dbCurrent, nDeviceType, arrTaskData)
                                
            Case DBAccessTaskIDEnum.Change_QueryMailboxes
                Change_QueryMailboxes(dbCurrent, arrTaskData)
                
            Case DBAccessTaskIDEnum.Fields_QueryMailboxes
                Fields_QueryMailboxes(dbCurrent, arrTaskData)
                
            Case DBAccessTaskIDEnum.Add_LocalMBCascadeLevels
                Call AddRemove_CascadeLevel(dbCurrent, arrTaskData, True)
                
            Case DBAccessTaskIDEnum.Del_LocalMBCascadeLevels
                Call AddRemove_CascadeLevel(dbCurrent, arrTaskData, False)

            Case Else
                ' Custom code vbObjectError + 513, which DoTask then returns through ErrorHandler.
                Err.Raise(vbObjectError + 512 + 1, "DBAccessServer.Mailbox", "Invalid Task ID is specified")
                
        End Select
        
        ' Return success
        DoTask = 0
        
Cleanup: 
        Exit Function
        
ErrorHandler: 
        ' Call the standard error message box
        ErrorMessageBox()
        
        ' REturn with error
        DoTask = Err.Number
        ' Err.Number is read before Resume because Resume clears the error state.
        Resume Cleanup
	End Function
	
    ''' <summary>
    ''' arrTaskData is two-dimensional, with one row per mailbox. Its columns, counted from the
    ''' second dimension's lower bound, are: device ID, mailbox address string, a Boolean, and, for
    ''' off-node mailboxes only, an integer in the fourth column. The ID returned by oAddDevices.Add
    ''' keys every further row.
    ''' </summary>
    Private Sub Add_QueryMailboxes(ByRef dbDatabase As Access.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim bVal As Boolean
        Dim nCount As Short
        Dim nStart As Short
        Dim nNumber As Short
        Dim nFirstIndex_TaskData As Short
        Dim nDeviceID As Integer
        Dim nMailboxId As Integer
        Dim nOffNodeMailboxIP As Integer
        Dim nEndIndex_TaskData As Short
        Dim oAddDevices As AddDevices
        Dim oAddMailbox As AddGenericTable
        Dim oAddOffNodeMailboxes As AddOffNodeMailboxes
        Dim oAddLocalMailboxes As AddGenericTable

        ' At first check for the existence of metadatabase records
        ' if not present then insert
        If (nDeviceType = DBAccess_DeviceTypeEnum.LocalMailbox) Then
            Dim rQuery As Access.Recordset
            ' The recordset is opened only for the effect of running the saved query, and no field
            ' is read. An error it raises reaches DoTask before any device row is written.
            rQuery = dbDatabase.OpenRecordset("QueryMetaDatabaseAVDAP", Access.RecordsetTypeEnum.dbOpenForwardOnly)
            rQuery.Close()
            rQuery = Nothing
        End If
        
        ' Create needed object for adding records
        oAddDevices = New AddDevices
        ' Only the devices helper receives Init; the other three helpers are used without it.
        oAddDevices.Init(dbDatabase)
        oAddMailbox = New AddGenericTable ' for Mailboxes table
        oAddOffNodeMailboxes = New AddOffNodeMailboxes ' for  offnode mailboxes
        oAddLocalMailboxes = New AddGenericTable ' for local mail box table
        
        'Get the bounds of the array
        nStart = LBound(arrTaskData, 1)
        nNumber = UBound(arrTaskData, 1)
        nFirstIndex_TaskData = LBound(arrTaskData, 2)
        nEndIndex_TaskData = UBound(arrTaskData, 2)
        
        ' Enumerate the array, add devices
        For nCount = nStart To nNumber
            ' Example: the row (7, "2001", True) adds device 7 with address "2001". For an
            ' off-node mailbox, the row (7, "2001", True, 100) also passes 100 to the off-node
            ' table.
            nDeviceID = arrTaskData(nCount, nFirstIndex_TaskData)
            Dim szMailboxAddr As String
            szMailboxAddr = arrTaskData(nCount, nFirstIndex_TaskData + 1)
            bVal = arrTaskData(nCount, nFirstIndex_TaskData + 2)

            ' add the device into the devices table
            nMailboxId = oAddDevices.Add(dbDatabase, nDeviceID, nDeviceType, szMailboxAddr)
            
            ' add the "Mailbox" into the Mailboxes table
            oAddMailbox.Add(dbDatabase, "Mailboxes", nMailboxId)
            
            ' Device types other than these two get only their Devices and Mailboxes rows.
            If (nDeviceType = DBAccess_DeviceTypeEnum.OffnodeMailbox) Then
                ' add the Offnode mail box device into the
                ' offnodemailboxes table
                nOffNodeMailboxIP = arrTaskData(nCount, nFirstIndex_TaskData + 3)
                oAddOffNodeMailboxes.Add(dbDatabase, nMailboxId, nOffNodeMailboxIP)
                
            ElseIf (nDeviceType = DBAccess_DeviceTypeEnum.LocalMailbox) Then
                ' insert the mailbox into the Localmailboxes table
                oAddLocalMailboxes.Add(dbDatabase, "LocalMailboxes", nMailboxId)
            End If
        Next nCount
        
        ' Cleanup
        oAddDevices = Nothing
        oAddMailbox = Nothing
        oAddOffNodeMailboxes = Nothing
        oAddLocalMailboxes = Nothing
        
    End Sub
	
	Private Sub Change_QueryMailboxes(ByRef dbDatabase As Access.Database, ByRef arrTaskData As Object)
		' Any non-object value in element 2 selects a change, which passes elements 0 and 2 to
		' ChangeExtensions. An object value, including Nothing, selects deletion. Element 1 is not
		' read.
		If VarType(arrTaskData(2)) <> VariantType.Object Then
			ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
		Else
			' Element 0 is the key for each of the six table deletions that follow. CleanDatabase
			' then runs with mode 1 for the same key.
			Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "Mailboxes", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "OffNodeMailboxes", arrTaskData(0))
			Call Del_GenericTable(dbDatabase, "LocalMailboxes", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "LocalMailboxPrimaryCascadeLevels", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "LocalMailboxAlternateCascadeLevels", arrTaskData(0))
            'We shouldn't assume that the DSS names and MWI are deleted
            'Let's find out with the cleanup function
            CleanDatabase(dbDatabase, arrTaskData(0), 1)
		End If
	End Sub
	
	Private Sub Fields_QueryMailboxes(ByRef dbDatabase As Access.Database, ByRef arrTaskData As Object)
        ' Elements 0 to 5 are passed in order, so the array must hold at least six entries.
        ChangeMailboxFields(dbDatabase, arrTaskData(0), arrTaskData(1), arrTaskData(2), arrTaskData(3), arrTaskData(4), arrTaskData(5))
    End Sub
    ''' <summary>
    ''' The task data layout from its lower bound is: cascade level, mailbox number, an array of
    ''' NECs, and the MWI flag. Adding also reads the AMIS flag at +4 and the NEC name at +5. Each
    ''' NEC in the array gets one Add or Delete call with the same other values.
    ''' </summary>
    Private Sub AddRemove_CascadeLevel(ByRef dbDatabase As Access.Database, ByRef arrTaskData As Object, ByRef bAddCascadeLevel As Boolean)
        Dim nLoop As Short
        Dim szMailboxNumber As String
        Dim bUseCascadeMWI As Boolean
        Dim bInvokeAmis As Boolean
        Dim nCascadeLevel As Integer
        Dim nec As Byte
        Dim nEndIndex As Integer
        Dim nStartIndex As Integer
        Dim arrNecs As Object
        Dim nStartNec As Short
        Dim nEndNec As Short
        Dim szNecName As String = ""
        Dim oAddCascadeLevels As AddLocalMBCascadeLevels
        
        nStartIndex = LBound(arrTaskData, 1)
        nEndIndex = UBound(arrTaskData, 1)
        
        'Get the nec Array boundaries
        
        arrNecs = arrTaskData(nStartIndex + 2)
        nStartNec = LBound(arrNecs, 1)
        nEndNec = UBound(arrNecs, 1)
        
        'Get the data
        nCascadeLevel = arrTaskData(nStartIndex)
        szMailboxNumber = arrTaskData(nStartIndex + 1)
        bUseCascadeMWI = arrTaskData(nStartIndex + 3)
        If bAddCascadeLevel Then
            bInvokeAmis = arrTaskData(nStartIndex + 4)
            szNecName = arrTaskData(nStartIndex + 5)
        End If
        
        oAddCascadeLevels = New AddLocalMBCascadeLevels
        
        For nLoop = nStartNec To nEndNec
            'Get the nec
            nec = arrNecs(nLoop)

            'Add the cascade level to the database
            If bAddCascadeLevel Then
                oAddCascadeLevels.Add(dbDatabase, nCascadeLevel, nec, bUseCascadeMWI, bInvokeAmis, szMailboxNumber, szNecName)
            Else
                ' Deletion is matched by MWI flag, level and NEC only; the mailbox number is not
                ' passed.
                oAddCascadeLevels.Delete(dbDatabase, bUseCascadeMWI, nCascadeLevel, nec)
            End If
        Next nLoop
        
        oAddCascadeLevels = Nothing
    End Sub
End Class
