' Adds the default application rows for a device. Init reads the primary attendant device id once
' from QueryPrimaryDevices. Each later Add writes an Applications row whose attendant is that
' device, plus a matching Applications_EM row. Init must run before Add, or the attendant id stays
' 0.
Imports Microsoft.Office.Interop

Friend Class AddApplications
    Private m_lngPrimaryAttendant As Integer

    Public Sub Init(ByRef dbCurrent As Access.Dao.Database)
        Dim rsDB As Access.Dao.Recordset
        rsDB = dbCurrent.OpenRecordset("QueryPrimaryDevices", Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)  ' Super-fast cursor
        ' Only the first row of the query is read, and CInt fails if that field is Null.
        m_lngPrimaryAttendant = CInt(rsDB.Fields("primary_attendant_device_id").Value)
        rsDB.Close()
        rsDB = Nothing
    End Sub
    Public Sub Add(ByRef dbCurrent As Access.Dao.Database, ByRef lngDeviceID As Integer)
        Dim rsDB1 As Access.Dao.Recordset
        Dim rsDB2 As Access.Dao.Recordset
        rsDB1 = dbCurrent.OpenRecordset("Applications", Access.Dao.RecordsetTypeEnum.dbOpenTable, Access.Dao.RecordsetOptionEnum.dbAppendOnly)
        rsDB2 = dbCurrent.OpenRecordset("Applications_EM", Access.Dao.RecordsetTypeEnum.dbOpenTable, Access.Dao.RecordsetOptionEnum.dbAppendOnly)
        With rsDB1
            .AddNew()
            .Fields("device_id").Value = lngDeviceID
            .Fields("attendant_device_id").Value = m_lngPrimaryAttendant
            ' Transfer recall and alternate message source both point back at the device itself,
            ' so device 42 gets 42 in both fields.
            .Fields("transfer_recall_destination_device_id").Value = lngDeviceID
            .Fields("alternate_message_source_device_id").Value = lngDeviceID
            .Update()
        End With
        With rsDB2
            .AddNew()
            .Fields("device_id").Value = lngDeviceID
            .Update()
        End With
        rsDB1.Close()
        rsDB2.Close()
    End Sub
End Class
