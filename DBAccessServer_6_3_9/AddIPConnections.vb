''' <summary>
''' Adds IPConnections rows that link a device to a default network group. Init reads the group's
''' device_id from a saved query into m_lngDefaultNetworkGroup. Add copies that cached value into
''' each new row, so calling Add before Init writes 0.
''' </summary>
Friend Class AddIPConnections
    Private m_lngDefaultNetworkGroup As Integer

    Public Sub Init(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database)
        Const cstrQueryNetworkingNetworkGroup As String = "QueryNetworkingNetworkGroup"

        With dbDatabase.OpenRecordset(cstrQueryNetworkingNetworkGroup, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
            m_lngDefaultNetworkGroup = .Fields("device_id").Value
            .Close()
        End With
    End Sub

    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer)
        With dbDatabase.OpenRecordset("IPConnections", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                ' Every row gets the same group until Init is called again.
                .Item("network_group_device_id").Value = m_lngDefaultNetworkGroup
            End With
            .Update()

            .Close()
        End With
    End Sub
End Class
