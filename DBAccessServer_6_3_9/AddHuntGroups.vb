''' <summary>
''' Adds HuntGroups rows whose recall device is the primary attendant. Init caches
''' primary_attendant_device_id from a saved query in m_lngPrimaryAttendant, and each later Add
''' writes that cached value. Init must run first or the recall device stays 0.
''' </summary>
Friend Class AddHuntGroups
    Private m_lngPrimaryAttendant As Integer

    Public Sub Init(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database)
        Const cstrQueryPrimaryDevices As String = "QueryPrimaryDevices"

        With dbDatabase.OpenRecordset(cstrQueryPrimaryDevices, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
            ' Only the first row of the query is read.
            m_lngPrimaryAttendant = .Fields("primary_attendant_device_id").Value

            .Close()
        End With
    End Sub

    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer)
        With dbDatabase.OpenRecordset("HuntGroups", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                .Item("recall_device_id").Value = m_lngPrimaryAttendant
            End With
            .Update()
            .Close()
        End With
    End Sub
End Class
