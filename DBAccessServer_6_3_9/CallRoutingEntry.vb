' Inserts a run of call routing entries at a given position and then fills in each entry's pattern
' and ring-in settings through DAO. DoTask accepts only the add task. Any error, including an
' unknown task id, goes to its handler, which shows ErrorMessageBox and returns Err.Number;
' success returns 0. Add_CallRoutingEntries first calls AddOrdered and then updates entries one by
' one by call routing table id and by order, starting at the given order and rising by one per
' entry.
Imports Microsoft.Office.Interop.Access.Dao

'
<System.Runtime.InteropServices.ProgId("CallRoutingEntry_NET.CallRoutingEntry")> _
Public Class CallRoutingEntry
    '
    '*****************************************************************************************
    '*
    '*    Interface Functions
    '*
    '*****************************************************************************************
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        '
        On Error GoTo ErrorHandler
        '
        '
        Select Case lTaskId
            Case eTask.lAdd_CallRoutingEntries
                Call Add_CallRoutingEntries(dbCurrent, lFolderType, arrTaskData)
            Case Else
                Err.Raise(-2147221503, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
        End Select
        '
        'Set the return value (return code) to success.
        DoTask = 0
        '
    ErrorHandler_Exit:
        '
        Exit Function
    ErrorHandler:
        Call ErrorMessageBox()
        '
        'Set the return value (return code) to the error number.
        DoTask = Err.Number
        '
        Resume ErrorHandler_Exit
    End Function
    '*****************************************************************************************
    Private Sub Add_CallRoutingEntries(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        '=====================================================================
        '=        Local Variables Declaration and Data Initialization        =
        '=====================================================================
        Dim btCallRoutingTableId As Byte
        '
        Dim iOrder As Integer
        '
        Dim strPattern As String
        '
        Dim btringInProcessType As Byte
        '
        Dim iRingInDeviceId As Integer
        '
        Dim btRingInTableId As Byte
        '
        Dim btMohProfileId As Byte
        '
        Dim arrCallRouting As Object
        '
        Dim iLowerBound, iUpperBound, iLoopCount As Short
        '
        Dim objGeneric As New AddGenericTable
        '
        Dim strTableName As String
        '
        Dim strsql As String

        '=====================================================================
        '=                  End of Variables Declaration                     =
        '=====================================================================
        '
        strTableName = Common.TableName(dbDatabase, lFolderType)
        ' arrTaskData holds an array whose bounds give the entry count, then the start order, the
        ' call routing table id, and a two-dimensional array of entry data.
        iOrder = arrTaskData(1)
        btCallRoutingTableId = arrTaskData(2)
        '
        Call objGeneric.AddOrdered(dbDatabase, strTableName, iOrder, arrTaskData(0), btCallRoutingTableId)
        '
        'Insertion of call_routing_table
        '
        iLowerBound = LBound(CType(arrTaskData(0), System.Array))
        ' The loop runs over the bounds of arrTaskData(0), not arrCallRouting, so arrCallRouting
        ' needs a row for every index in that range.
        iUpperBound = UBound(CType(arrTaskData(0), System.Array))
        arrCallRouting = arrTaskData(3)
        ' Ring-in type, device, table and MOH profile are read from row 0 only and written to
        ' every entry.
        btringInProcessType = arrCallRouting(0, 1)
        ' CShort raises an overflow for a device id outside the Short range, even though the
        ' variable is an Integer.
        iRingInDeviceId = CShort(arrCallRouting(0, 2))
        btRingInTableId = arrCallRouting(0, 3)
        btMohProfileId = arrCallRouting(0, 4)
        '
        For iLoopCount = iLowerBound To iUpperBound
            '
            strPattern = arrCallRouting(iLoopCount, 0)
            ' The pattern is wrapped in double quotes with each embedded quote doubled, so ab"c
            ' becomes "ab""c". This UPDATE always names CallRoutingEntries, whatever table
            ' Common.TableName returned.
            strsql = "UPDATE CallRoutingEntries SET CallRoutingEntries.pattern_name = " & Chr(34) & Replace(strPattern, Chr(34), Chr(34) & Chr(34))
            strsql = strsql & Chr(34) & ", [ring_in_type_id] = " & btringInProcessType
            strsql = strsql & ", [ring_in_device_id] = " & iRingInDeviceId
            strsql = strsql & ", [ring_in_call_routing_table_id] = " & btRingInTableId
            strsql = strsql & ", [moh_profile_id] = " & btMohProfileId
            strsql = strsql & " WHERE [call_routing_table_id] = " & btCallRoutingTableId
            ' Order starts at arrTaskData(1) and rises once per pass; a start of 5 with bounds 0
            ' to 2 updates orders 5, 6 and 7.
            strsql = strsql & " AND [order] = " & iOrder
            dbDatabase.Execute(strsql)
            '
            iOrder += 1
        Next
        '
        objGeneric = Nothing
    End Sub


End Class
