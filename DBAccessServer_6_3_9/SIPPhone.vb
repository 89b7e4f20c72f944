' Applies add and change tasks for SIP phone stations to a DAO database, using the same dispatch
' and error path as the other task classes. DoTask sends add tasks to Add_QueryPhones and change
' tasks to Change_QueryPhones. Each row of the task array gives a mailbox id, a station name and a
' SIP table id. The device id created from these becomes the station id in every later table:
' Stations, StationsVolatile, the auto extension list, StationForwardInformation and SIPDevices.
' Changing either updates the station and mailbox extensions, or deletes all of those rows.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

<ProgId("SIPPhone_NET.SIPPhone")> Public Class SIPPhone

    Public Function DoTask(ByRef dbCurrent As DAO.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        ' Errors from the handlers reach ErrHandler, which reports them and returns their number
        ' in place of 0.
        On Error GoTo ErrHandler

        Select Case lTaskId
            Case eDbTasks.eConst_QueryAdd
                Call Add_QueryPhones(dbCurrent, nDeviceType, arrTaskData)

            Case eDbTasks.eConst_QueryChange
                Call Change_QueryPhones(dbCurrent, arrTaskData)

            Case Else
                Call Err.Raise(vbObjectError + eErrors.eErr_InvalidTaskID, "DBAccessServer.SIPTrunk", "Invalid Task ID is specified")
        End Select

        DoTask = 0

ExitHandler:
        Exit Function

ErrHandler:
        Call ErrorMessageBox()
        DoTask = Err.Number

        Resume ExitHandler
    End Function

    ''' <summary>
    ''' Unlike the row loop of the translator add, the row and column bounds are read separately, so
    ''' the first column need not have index 0.
    ''' </summary>
    Private Sub Add_QueryPhones(ByRef dbDatabase As DAO.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim nStationId As Integer
        Dim i As Short
        Dim nMailboxId As Integer
        Dim dev_VirtualStation As AddDevices
        Dim dev_Station As AddStations
        Dim dev_StationsVolatileTable As AddGenericTable
        Dim dev_SIPTable As AddGenericTable
        Dim dev_StationForwardInformation As AddGenericTable
        Dim dev_UserExtensionListExtensionsTable As AddGenericTable
        Dim nLRow As Short
        Dim nHRow As Short
        Dim nLColumn As Short
        Dim nHColumn As Short
        Dim nSIPTableId As Integer
        Dim nExtensionListDeviceId As Integer
        Dim rsRecordset As DAO.Recordset
        Dim sStationName As String

        dev_VirtualStation = New AddDevices
        Call dev_VirtualStation.Init(dbDatabase)

        dev_SIPTable = New AddGenericTable

        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nLRow = LBound(arrTaskData, 1)
        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nHRow = UBound(arrTaskData, 1)
        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nLColumn = LBound(arrTaskData, 2)
        'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        nHColumn = UBound(arrTaskData, 2)

        dev_Station = New AddStations
        dev_StationsVolatileTable = New AddGenericTable
        dev_UserExtensionListExtensionsTable = New AddGenericTable
        dev_StationForwardInformation = New AddGenericTable

        ' Each row adds one phone: for an array (0 To 2, 0 To 2) three stations are created, each
        ' from columns 0, 1 and 2.
        For i = nLRow To nHRow
            'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData(i, nLColumn). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            nMailboxId = arrTaskData(i, nLColumn)

            'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData(i, nLColumn). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            sStationName = arrTaskData(i, nLColumn + 1)

            'UPGRADE_WARNING: Couldn't resolve default property of object arrTaskData(i, nLColumn). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            nSIPTableId = arrTaskData(i, nLColumn + 2)

            ' The device must exist first, because its returned id is the station id that every
            ' later table row uses.
            nStationId = dev_VirtualStation.Add(dbDatabase, nMailboxId, nDeviceType, sStationName)

            ' Init runs again on each pass, just before Add, so each station is added right after
            ' it.
            dev_Station.Init(dbDatabase)
            dev_Station.Add(dbDatabase, nStationId, nDeviceType)

            Call dev_StationsVolatileTable.Add(dbDatabase, "StationsVolatile", nStationId)

            ' The query is reopened for each station, and the device_id of its first record is
            ' taken as the extension list the station joins.
            rsRecordset = dbDatabase.OpenRecordset("QueryAutoExtensionListStation", RecordsetTypeEnum.dbOpenForwardOnly)

            nExtensionListDeviceId = rsRecordset.Fields("device_id").Value

            ' The recordset is closed before the next table inserts, so no cursor stays open on
            ' the query.
            rsRecordset.Close()
            ' Add the station ID to the auto-extension list device ID.
            Call dev_UserExtensionListExtensionsTable.Add(dbDatabase, "UserExtensionListExtensions", nExtensionListDeviceId, nStationId)

            Call dev_StationForwardInformation.Add(dbDatabase, "StationForwardInformation", nStationId)

            ' The SIPDevices row links the new station to the SIP table id taken from the third
            ' column.
            Call dev_SIPTable.Add(dbDatabase, "SIPDevices", nStationId, nSIPTableId)

        Next i

        dev_VirtualStation = Nothing
        dev_Station = Nothing
        dev_SIPTable = Nothing
        dev_UserExtensionListExtensionsTable = Nothing
        dev_StationForwardInformation = Nothing

    End Sub

    Private Sub Change_QueryPhones(ByRef dbDatabase As DAO.Database, ByRef arrTaskData As Object)
        ' Element 0 is the station id, element 1 is passed to the mailbox helpers, and element 2
        ' holds new extension data. When element 2 is Nothing, VarType returns VariantType.Object
        ' and the station is deleted.
        If VarType(arrTaskData(2)) <> VariantType.Object Then

            Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
            ' The new extension data is applied both to the station and to the mailbox data named
            ' by element 1.
            Call ChangeAssociatedMailboxExtensions(dbDatabase, arrTaskData(1), arrTaskData(2))

        Else
            ' The deletes use the station id from element 0 for each table that Add_QueryPhones
            ' filled, except the extension list.
            Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "Stations", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "SIPDevices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationForwardInformation", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationsVolatile", arrTaskData(0))
            ' The extension-list entries and mailbox flags are cleared through element 1, not the
            ' station id.
            Call DeleteAssociatedExtensionIDs(dbDatabase, arrTaskData(1))
            Call RemoveAssociatedMailboxFlags(dbDatabase, arrTaskData(1))
            ' CleanDatabase runs last, after every table row for the station has been removed.
            Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub


End Class
