' Carries out voice-portal and voice-processor database tasks that arrive as a task id plus a
' loosely typed data array, using DAO tables and SQL. VoicePortal.DoTask hands add requests to
' Add_VoicePortals and change requests to Change_VoicePortals. Adding creates each device through
' AddDevices and then writes an IVRBaseConfiguration row for it, except for remote click-to-call
' devices. Changing either rewrites extensions or deletes the device and its related rows.
' VoiceProcessor.DoTask seeds empty single-row tables with a key of 1, and for a nonzero voice
' mail type it also writes that type, fixed defaults and an AMIS outgoing access device. Both
' dispatchers show a message on any error and return the error number.
Imports Microsoft.Office.Interop.Access.Dao

#Region "VoicePortal_NET Interface Definition"
''' <summary>
''' DBServer interface definition
''' </summary>
<System.Runtime.InteropServices.Guid("D6F88E95-8A27-4ae6-B6DE-0542A0FC7039")> _
Public Interface _DBServer
    ''' <summary>
    ''' Dispatch ids fix the IDispatch member numbers that late-bound COM clients call, so they stay
    ''' the same even if the members are reordered.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(1)> _
    Function InitializeDatabase(ByRef DatabaseName As String, ByVal boolInitializeFlavor As Boolean) As Boolean
    <System.Runtime.InteropServices.DispId(2)> _
    Function DoTask(ByVal lTaskId As Integer, ByVal lFolderType As Integer, ByRef arrTaskData As Object) As Integer
End Interface
#End Region


#Region "VoicePortal_NET Component Implementation"
''' <summary>
''' COM clients create this class by this ProgId.
''' </summary>
<System.Runtime.InteropServices.ProgId("VoicePortal_NET.VoicePortal")> _
Public Class VoicePortal
    ''' <summary>
    ''' Sets device properties
    ''' </summary>
    ''' <param name="dbCurrent">Current database</param>
    ''' <param name="lTaskId">Task id</param>
    ''' <param name="nDeviceType">Device type</param>
    ''' <param name="arrTaskData">Input/output data array.</param>
    ''' <returns>Zero in case of success, nonzero otherwise</returns>
    Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef nDeviceType As Int16, ByRef arrTaskData As Object) As Integer
        ' Any error raised here or inside the helpers jumps to ErrorHandler, so Return 0 is
        ' reached only when the whole task succeeded.
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case DBIDs.lADD_VOICEPORTAL
                Call Add_VoicePortals(dbCurrent, nDeviceType, arrTaskData)
            Case DBIDs.lCHANGE_VOICEPORTAL
                Call Change_VoicePortals(dbCurrent, arrTaskData)
            Case Else
                ' An unknown task id becomes an error, so the caller gets
                ' HR_INVALID_PARAM_TASK_CODE back as the return value.
                Err.Raise(HR_INVALID_PARAM_TASK_CODE, "DBAccessServer.Keyset", "Invalid task id is specified!")
        End Select
        Return 0
ExitSub:
        Exit Function
ErrorHandler:
        ErrorMessageBox()
        ' The result is set before Resume because Resume clears Err, and Exit Function then
        ' returns this number.
        DoTask = Err.Number
        Resume ExitSub
    End Function


    ''' <summary>
    ''' Add voiceportals.
    ''' </summary>
    ''' <param name="dbDatabase">Current database</param>
    ''' <param name="nDeviceType">Device type</param>
    ''' <param name="arrTaskData">Array in form ((dev_id1, nn1), (dev_id2, nn2),...), 
    ''' where nn1, nn2,... - network node names, dev_id1, dev_id2, ... - device ids for devices being added.</param>
    Private Sub Add_VoicePortals(ByRef dbDatabase As Database, ByRef nDeviceType As Int16, ByRef arrTaskData As Object)
        Dim nlCount As Short
        Dim lID As Integer
        Dim lNewDeviceID As Integer

        Dim rsTable As Recordset

        Dim dev_id1stIndex As Integer
        Dim dev_id2ndIndex As Integer

        Dim rowNetworkNode As Integer
        Dim colNetworkNode As Integer

        ' Rows are devices and columns are fields: the lower bound of dimension 2 is the device id
        ' column, and the node name is read from the next column. In a zero-based 2x2 array, row 0
        ' gives the id at (0,0) and the name at (0,1).
        dev_id1stIndex = LBound(arrTaskData, 2)
        dev_id2ndIndex = UBound(arrTaskData, 2)

        rowNetworkNode = LBound(arrTaskData, 1)
        colNetworkNode = UBound(arrTaskData, 1)

        Dim addDevicesObj As New AddDevices

        ' AddDevices is given the database before Add is called on it.
        addDevicesObj.Init(dbDatabase)
        Dim nlDefaultNetworkType As String = ""
        Dim nlDefaultGeneralType As String = ""
        Dim strNodeName As String
        Dim addDeviceResult As Integer
        ' The device type picks the network and general type strings passed to Add. Any other type
        ' leaves both strings empty.
        If nDeviceType = DEVICE_TYPE_REMOTE_CLICK_TO_CALL_DEV Then
            nlDefaultNetworkType = "OfficeLink"
            nlDefaultGeneralType = "OfficeLink"
        ElseIf nDeviceType = DEVICE_TYPE_CNF_ASSISTANT_IVR Then
            nlDefaultNetworkType = "Conference Assistant"
            nlDefaultGeneralType = "CONFERENCE"
        ElseIf nDeviceType = DEVICE_TYPE_VOICE_PORTAL Then
            nlDefaultNetworkType = "Config Assistant"
            nlDefaultGeneralType = "ASSISTANT"
        End If

        ' nlCount is a Short, so a row bound above 32767 raises an overflow that DoTask reports as
        ' an error.
        For nlCount = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            lID = arrTaskData(nlCount, dev_id1stIndex)
            strNodeName = arrTaskData(nlCount, dev_id1stIndex + 1)
            ' The value Add returns is used as the new device's id for the IVRBaseConfiguration
            ' row. g_lngNodeID is passed as the node for every device.
            addDeviceResult = addDevicesObj.Add(dbDatabase, lID, nDeviceType, strNodeName, _
                g_lngNodeID, nlDefaultNetworkType, nlDefaultGeneralType)
            lNewDeviceID = addDeviceResult

            ' Remote click-to-call devices get no IVRBaseConfiguration row.
            If nDeviceType <> DEVICE_TYPE_REMOTE_CLICK_TO_CALL_DEV Then
                'Add to IVRBaseConfiguration
                rsTable = dbDatabase.OpenRecordset("IVRBaseConfiguration", RecordsetTypeEnum.dbOpenTable, RecordsetOptionEnum.dbAppendOnly)
                With rsTable
                    .AddNew()

                    .Fields("device_id").Value = lNewDeviceID
                    If nDeviceType = DEVICE_TYPE_CNF_ASSISTANT_IVR Then
                        ' Only conference assistant rows set maximum_concurrent_calls, to 20. The
                        ' other types leave the field as the new row gives it.
                        .Fields("maximum_concurrent_calls").Value = 20
                    End If

                    .Update()
                End With
                rsTable.Close()
            End If
        Next nlCount

        addDevicesObj = Nothing
    End Sub

    ''' <summary>
    ''' Changes the extensions of a voice portal device, or deletes the device
    ''' </summary>
    ''' <param name="dbDatabase">Current database</param>
    ''' <param name="arrTaskData">Task data array</param>
    ''' <remarks>Also changes AssociatedMailbox's</remarks>
    Private Sub Change_VoicePortals(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        ' Element 0 is the device id, element 1 goes to the mailbox and associated-extension
        ' routines, and element 2 decides the action. A non-object element 2 is taken as extension
        ' data to apply. An object in element 2 means the device is deleted.
        If (VarType(arrTaskData(2)) <> vbObject) Then
            Call ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))

            Call ChangeExtension.ChangeAssociatedMailboxExtensions(dbDatabase, arrTaskData(1), arrTaskData(2))
        Else
            ' Deletion removes the Devices row and then the IVRBaseConfiguration row, both keyed
            ' by element 0. It then removes the associated extension ids from element 1 and
            ' finally runs the general cleanup for the device.
            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))

            Call AddDeleteGeneric.Del_GenericTable(dbDatabase, "IVRBaseConfiguration", arrTaskData(0))

            Call ChangeExtension.DeleteAssociatedExtensionIDs(dbDatabase, arrTaskData(1))

            'Clean up other related tables
            Call Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)

        End If

    End Sub

End Class
#End Region

#Region "Module Class Implementation"
Class VoiceProcessor
    ''' <summary>
    ''' Database task processor for the module
    ''' </summary>
    ''' <param name="dbCurrent">Current database</param>
    ''' <param name="lTaskId">Task id</param>
    ''' <param name="lFolderType">System or custom. Ignored.</param>
    ''' <param name="arrTaskData">Task parameters</param>
    ''' <returns>0 in case of success, nonzero otherwise</returns>
    Public Overloads Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        ' Errors follow the same path as VoicePortal.DoTask: a message box, then Err.Number as the
        ' return value.
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case DBIDs.lADD_DEFAULT_ENTRIES
                Call Add_DefaultEntries(dbCurrent, arrTaskData)
            Case Else
                Err.Raise(HR_INVALID_PARAM_TASK_CODE, "DBAccessServer.VoiceProcessor", _
                    "Invalid Task ID is specified!")
        End Select


        Return 0
ExitSub:
        Exit Function
ErrorHandler:
        ErrorMessageBox()
        DoTask = Err.Number
        Resume ExitSub
    End Function


    ''' <summary>
    ''' Default data for Voice Processor
    ''' </summary>
    ''' <param name="dbCurrent">Current database</param>
    ''' <param name="arrTaskData">Array in form (vm_type, 0)</param>
    Private Sub Add_DefaultEntries(ByRef dbCurrent As Database, ByRef arrTaskData As Object)
        Dim strTableName As String
        Dim strField As String


        ' Each listed table gains a row only if it is empty. The NetworkingAVDAP row seeded here
        ' is the one that UpdateAMISOutgoingAccess later updates.
        strTableName = "SubscriberStatistics"
        strField = "subscriber_statistics_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "TimersAndLimitsAVDAP"
        strField = "timers_and_limits_avdap_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "ReportsAVDAP"
        strField = "reports_avdap_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "SMDRAVDAP"
        strField = "smdravdap_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "MaintenanceAVDAP"
        strField = "maintenance_avdap_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "FaxOnDemand"
        strField = "fax_on_demand_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "DTMFDetection"
        strField = "dtmf_detection_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "VoiceMail"
        strField = "voice_mail_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "AutoAttendant"
        strField = "auto_attendant_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "NetworkingAVDAP"
        strField = "networking_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "AVDAPInformation"
        strField = "avdap_information_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        strTableName = "DiskStatistics"
        strField = "disk_statistics_id"
        Call Add_DefaultEntry(dbCurrent, strTableName, strField)

        Dim voiceMailType As Byte
        Dim strSQL As String

        ' The conversion runs after all the seeding, so a value outside 0 to 255 raises an error
        ' but leaves the seeded rows in place.
        voiceMailType = CType(arrTaskData(0), Byte)

        ' A voice mail type of zero skips every update below, so the tables keep only their seeded
        ' rows.
        If voiceMailType <> 0 Then
            ' These UPDATE statements have no WHERE clause and change every row. In the single-row
            ' tables seeded above, that is the one row.
            strSQL = "UPDATE VersionAVDAP SET os = " & voiceMailType
            dbCurrent.Execute(strSQL)

            strSQL = "UPDATE AVDAP set voice_mail_type = " & voiceMailType
            dbCurrent.Execute(strSQL)

            strSQL = "UPDATE AVDAPInformation set system_administrator_mailbox_id = 1"
            dbCurrent.Execute(strSQL)

            strSQL = "UPDATE FaxOnDemand set logo_document_id = 1"
            dbCurrent.Execute(strSQL)

            strSQL = "UPDATE ReportsAVDAP set auto_print_day = 1"
            dbCurrent.Execute(strSQL)


            ' This must come after NetworkingAVDAP is seeded, or its UPDATE would find no row to
            ' change.
            Call UpdateAMISOutgoingAccess(dbCurrent)
        End If

    End Sub


    ''' <summary>
    ''' Adds one static row to database. This affects only one row table.
    ''' </summary>
    ''' <param name="dbCurrent">Current database</param>
    ''' <param name="strName">Table name</param>
    ''' <param name="strFieldKey">Table key field</param>
    Private Sub Add_DefaultEntry(ByRef dbCurrent As Database, ByRef strName As String, ByRef strFieldKey As String)
        Dim rsTable As Recordset
        Dim strFieldName As String

        ' The table is opened only to test whether it has rows and, if not, to append one.
        rsTable = dbCurrent.OpenRecordset(strName)

        ' EOF right after opening means the table is empty. A table that already has rows is left
        ' untouched, so repeated calls add no duplicates.
        If rsTable.EOF Then

            With rsTable
                ' AddNew and Update store a row with the field defaults, and the UPDATE then sets
                ' the key on every row, which is that one row. For SubscriberStatistics the SQL is
                ' UPDATE SubscriberStatistics SET SubscriberStatistics.subscriber_statistics_id =
                ' 1.
                .AddNew()
                .Update()

                strFieldName = "UPDATE " & strName & " SET " & strName & "." _
                    & strFieldKey & " = 1"

                dbCurrent.Execute(strFieldName)
            End With

        End If
        ' Reached on both paths, so the recordset is closed whether or not a row was added.
        rsTable.Close()
    End Sub

    ''' <summary>
    ''' Updates amis networking outgoing access given the dialing number from
    ''' feature (code) Access Number.
    ''' </summary>
    ''' <param name="dbCurrent">Current database</param>
    ''' <remarks>Identifier for Access Number is 468, with 982 (File Delivery Number) as fallback.
    ''' If the code is defined, the amis_outgoing_access field gets value from device's device_id.
    ''' Otherwise the value is set to 1.</remarks>
    Private Sub UpdateAMISOutgoingAccess(ByRef dbCurrent As Database)
        Dim dev_id As Integer
        Dim dialing_number_id As Short

        Dim rs As Recordset
        Dim strSQL As String
        Dim bSummaryError As Boolean

        Const CODE_ACCESS_NUMBER As Integer = 468
        Const CODE_FILE_DELIVERY_NUMBER As Integer = 982
        bSummaryError = False

        ' Only the first matching row is read from the forward-only recordset.
        strSQL = "SELECT FeatureCodesStaticInformation.feature_code_logical_number_id " & _
            "FROM FeatureCodesStaticInformation WHERE description_id = " & CODE_ACCESS_NUMBER

        rs = dbCurrent.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenForwardOnly)
        If Not rs.EOF Then
            ' dialing_number_id is a Short, so a logical number id outside its range raises an
            ' overflow.
            dialing_number_id = rs.Fields("feature_code_logical_number_id").Value
        Else
            ' The first recordset is closed before rs is reused. The Close after the If then
            ' closes whichever recordset is still open.
            rs.Close()
            strSQL = "SELECT FeatureCodesStaticInformation.feature_code_logical_number_id " & _
                "FROM FeatureCodesStaticInformation WHERE description_id = " & CODE_FILE_DELIVERY_NUMBER

            rs = dbCurrent.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenForwardOnly)
            If Not rs.EOF Then
                dialing_number_id = rs.Fields("feature_code_logical_number_id").Value
            Else
                bSummaryError = True
            End If
        End If
        rs.Close()
        rs = Nothing

        ' The second lookup turns the logical number into a device id through FeatureCodes.
        If Not bSummaryError Then
            strSQL = "SELECT FeatureCodes.device_id FROM FeatureCodes WHERE logical_number_id = " _
                & dialing_number_id
            rs = dbCurrent.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenForwardOnly)
            If Not rs.EOF Then
                dev_id = rs.Fields("device_id").Value
            Else
                bSummaryError = True
            End If
            rs.Close()
        End If

        ' For example, if description 468 has no row but 982 gives logical number 5, and
        ' FeatureCodes maps 5 to device 40, the update writes 40. If FeatureCodes had no row for
        ' 5, it would write 1.
        If bSummaryError Then
            dev_id = 1 ' not used dev_id
        End If

        ' With no WHERE clause, every NetworkingAVDAP row gets the same value.
        strSQL = "UPDATE NetworkingAVDAP set amis_outgoing_access = " & dev_id
        dbCurrent.Execute(strSQL)
    End Sub
End Class
#End Region
