' Fills in the default rows for a newly created station. Init reads four device IDs once from
' saved queries and keeps them in fields. Init must therefore run on the same instance before Add
' or AddIPStation, which copy those IDs into every row they append. Add writes the station's
' Stations row, and AddIPStation writes one IPDevices row and one IPNetworkConfigurations row,
' both keyed by the caller's device ID.
Imports Microsoft.Office.Interop.Access

Class AddStations

    ''' <summary>
    ''' Device IDs cached by Init; they stay 0 until Init has run.
    ''' </summary>
    Private m_lngPrimaryAttendant As Integer
    Private m_lngCallForwardFeatureCode As Integer
    Private m_lngPrimaryCOTrunkGroup As Integer
    Private m_lngDefaultNetworkGroup As Integer

    ''' <summary>
    ''' Only the first row of each query is read, so a forward-only recordset is enough and any
    ''' further rows are ignored.
    ''' </summary>
    Public Sub Init(ByRef dbDatabase As DAO.Database)
        Dim rsQuery As DAO.Recordset

        'Get the primary attendant user device
        rsQuery = dbDatabase.OpenRecordset("QueryPrimaryDevices", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        m_lngPrimaryAttendant = rsQuery.Fields("primary_attendant_device_id").Value
        rsQuery.Close()

        'Get the primary CO trunk group
        rsQuery = dbDatabase.OpenRecordset("QueryPrimaryCOTrunkGroup", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        m_lngPrimaryCOTrunkGroup = rsQuery.Fields("device_id").Value
        rsQuery.Close()

        ' get the default network group
        rsQuery = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        m_lngDefaultNetworkGroup = rsQuery.Fields("device_id").Value
        rsQuery.Close()

        'Get the call forwarding feature control code
        rsQuery = dbDatabase.OpenRecordset("QueryFeatureCodeCallForward", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        m_lngCallForwardFeatureCode = rsQuery.Fields("device_id").Value
        rsQuery.Close()
    End Sub


    Public Sub Add(ByRef dbDatabase As DAO.Database, _
                    ByRef lngDeviceID As Integer, _
                    ByRef nDeviceType As Short)
        Dim rsTable As DAO.Recordset


        ' The append-only table recordset is used only to add the new row, never to read existing
        ' ones.
        rsTable = dbDatabase.OpenRecordset("Stations", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)

        With rsTable
            .AddNew()

            .Fields("device_id").Value = lngDeviceID

            ' The attendant and the message center both go to the primary attendant, while
            ' outgoing and emergency both go to the primary CO trunk group.
            .Fields("attendant_device_id").Value = m_lngPrimaryAttendant
            .Fields("message_center_device_id").Value = m_lngPrimaryAttendant
            .Fields("outgoing_device_id").Value = m_lngPrimaryCOTrunkGroup
            .Fields("emergency_device_id").Value = m_lngPrimaryCOTrunkGroup

            ' Transfer recall points back at the station being added.
            .Fields("transfer_recall_destination_device_id").Value = lngDeviceID

            ' Only these three device types set the flag; for any other type the field keeps the
            ' table's default.
            If nDeviceType = DEVICE_TYPE_SINGLE_LINE Or nDeviceType = DEVICE_TYPE_IP_SINGLE_LINE Or _
                                    nDeviceType = DEVICE_TYPE_PHANTOM Then
                .Fields("ring_ic_always_flag").Value = True
            End If


            ' Update commits the row begun by AddNew; closing the recordset without it would drop
            ' the pending row.
            .Update()

        End With

        rsTable.Close()
    End Sub

    Public Sub AddIPStation(ByRef dbDatabase As DAO.Database, _
                            ByRef lngDeviceID As Integer, _
                            ByRef szMAC As String, _
                            ByRef nDeviceType As Short)
        Dim rsTable As DAO.Recordset
        Dim rsFlat As DAO.Recordset

        ' First to the IPDevices table
        rsTable = dbDatabase.OpenRecordset("IPDevices", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)

        'Now add to the IPNetworkConfigurations table 
        rsFlat = dbDatabase.OpenRecordset("IPNetworkConfigurations", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)

        With rsTable
            .AddNew()

            .Fields("device_id").Value = lngDeviceID
            .Fields("network_group_device_id").Value = m_lngDefaultNetworkGroup

            ' set the remote_server_nat_type for 1058 phones and 1228 phones
            If nDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT Or nDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
                .Fields("remote_server_nat_type").Value = 0
            End If

            .Update()

        End With

        ' Now add to the IPNetworkConfigurations table
        With rsFlat
            .AddNew()

            .Fields("device_id").Value = lngDeviceID
            ' An empty MAC leaves the field at the table default rather than storing an empty
            ' string.
            If szMAC <> "" Then
                .Fields("device_mac_address").Value = szMAC
            End If

            ' set the ports for the 1058 phones and the 1228 phones
            If nDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT Or nDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
                ' Only these two types get the fixed receive port; other IP stations keep the
                ' table's default.
                .Fields("audio_stream_receive_port").Value = 50100
            End If

            .Update()

        End With

        rsTable.Close()
        rsFlat.Close()

    End Sub

End Class
