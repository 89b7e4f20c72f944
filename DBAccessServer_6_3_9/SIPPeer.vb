' Applies add and change tasks for SIP translator devices to a DAO database. DoTask picks the
' handler from the task id. An error in either handler, or an unknown task id, goes to
' ErrorMessageBox and its number is returned; success returns 0. Adding walks the rows of a
' two-dimensional task array. For each row it creates a device and a SIPTranslators row, sets the
' network group from QueryDefaultNetworkGroup, and then sets columns that depend on the device
' type. Changing either passes new extension data on or deletes the translator.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

<ProgId("SIPPeer_NET.SIPPeer")> Public Class SIPPeer

    Public Function DoTask(ByRef dbCurrent As DAO.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        ' The handlers have no error handling of their own, so their errors land in ErrHandler.
        On Error GoTo ErrHandler

        Select Case lTaskId
            Case eDbTasks.eConst_QueryAdd
                Call Add_QuerySIPPeers(dbCurrent, nDeviceType, arrTaskData)

            Case eDbTasks.eConst_QueryChange
                Call Change_QuerySIPPeers(dbCurrent, arrTaskData)

            Case Else
                ' Adding vbObjectError puts this error in the user-defined range, apart from
                ' runtime errors.
                Call Err.Raise(vbObjectError + eErrors.eErr_InvalidTaskID, "DBAccessServer.SIPPeer", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHandler:
        Exit Function

ErrHandler:
        Call ErrorMessageBox()
        ' Err.Number is read after ErrorMessageBox returns, so the caller gets the number of the
        ' failure.
        DoTask = Err.Number

        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Each row of arrTaskData holds the peer id in the first column and the translator name in the
    ''' next one; for an array (0 To 1, 0 To 1) two translators are added.
    ''' </summary>
    Private Sub Add_QuerySIPPeers(ByRef dbDatabase As DAO.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim nSIPPeerId As Integer
        Dim i As Short
        Dim nDeviceId As Integer
        Dim nLRow As Short
        Dim nHRow As Short

        Dim dev_Peers As AddDevices
        Dim dev_TranslatorsTable As AddGenericTable
        Dim rsRecordset As DAO.Recordset
        Dim sQueryString As String
        Dim sTranslatorName As String

        dev_Peers = New AddDevices
        Call dev_Peers.Init(dbDatabase)

        dev_TranslatorsTable = New AddGenericTable

        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nLRow = LBound(arrTaskData, 2)
        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nHRow = UBound(arrTaskData, 2)

        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        For i = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData(i, nLRow). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            nSIPPeerId = arrTaskData(i, nLRow)

            'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData(i, nLRow). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sTranslatorName = arrTaskData(i, nLRow + 1)

            'Add the SIP translator.
            nDeviceId = dev_Peers.Add(dbDatabase, nSIPPeerId, nDeviceType, sTranslatorName)
            ' The device id returned by dev_Peers.Add keys the SIPTranslators row and every UPDATE
            ' below.
            Call dev_TranslatorsTable.Add(dbDatabase, "SIPTranslators", nDeviceId)

            ' The query is reopened for each row, and the device_id of its first record becomes
            ' the network group.
            rsRecordset = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", RecordsetTypeEnum.dbOpenForwardOnly)
            Try

                ' Both ids are joined into the SQL text as numbers, without quoting.
                sQueryString = "UPDATE SIPTranslators SET network_group_device_id = " & rsRecordset.Fields("device_id").Value & " WHERE device_id = " & nDeviceId

                Call dbDatabase.Execute(sQueryString)

                ' Only the device types checked below get extra columns; any other type keeps just
                ' the network group.
                If nDeviceType = DEVICE_TYPE_SIP_VM Then
                    sQueryString = "UPDATE SIPTranslators SET display_supported = 1 WHERE device_id = " & nDeviceId

                    Call dbDatabase.Execute(sQueryString)
                End If

                If nDeviceType = DEVICE_TYPE_SIP_TRUNK_GROUP Then
                    ' No and Yes are Access SQL boolean literals.
                    sQueryString = "UPDATE SIPTranslators SET message_waiting_indication_enabled = No WHERE device_id = " & nDeviceId
                    Call dbDatabase.Execute(sQueryString)
                
                End If

                If nDeviceType = DEVICE_TYPE_SIP_PHONE_GROUP Then
                    sQueryString = "UPDATE SIPTranslators SET static_binding = No, early_media_supported = Yes, keep_alive_ping_enabled = No, call_failure_threshold = 0, message_waiting_indication_enabled = No, enable_authentication = Yes, maximum_concurrent_calls = 1 WHERE device_id = " & nDeviceId

                    Call dbDatabase.Execute(sQueryString)
                End If

            Finally
                ' Finally closes the recordset even when an UPDATE fails, before the error reaches
                ' DoTask.
                rsRecordset.Close()
            End Try

        Next i

        dev_Peers = Nothing
        dev_TranslatorsTable = Nothing
    End Sub

    ''' <summary>
    ''' arrTaskData is one-dimensional here: element 0 is the device id and element 2 is the new
    ''' extension data. When element 2 is Nothing, VarType reports VariantType.Object, which selects
    ''' deletion.
    ''' </summary>
    Private Sub Change_QuerySIPPeers(ByRef dbDatabase As DAO.Database, ByRef arrTaskData As Object)
        If VarType(arrTaskData(2)) <> VariantType.Object Then
            Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "SIPTranslators", arrTaskData(0))
            ' CleanDatabase runs last, after the Devices and SIPTranslators rows for the id are
            ' gone.
            Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub
End Class
