Imports Microsoft.Office.Interop.Access

Class AddTrunks

    Private m_lngUnusedCOTrunkGroup As Integer
    Private m_lngDefaultNetworkGroup As Integer

    Private m_intBoard As Short
    Private m_intPort As Short
    Private m_lngNodeTrunkGroup As Integer

    Public Sub Init(ByRef dbDatabase As DAO.Database)
        Dim rsGeneric As DAO.Recordset

        ' get the unused trunk group
        rsGeneric = dbDatabase.OpenRecordset("QueryUnusedCOTrunkGroup", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        m_lngUnusedCOTrunkGroup = rsGeneric.Fields("device_id").Value
        rsGeneric.Close()
        rsGeneric = Nothing

        ' get the default network group
        rsGeneric = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        m_lngDefaultNetworkGroup = rsGeneric.Fields("device_id").Value
        rsGeneric.Close()
        rsGeneric = Nothing

        'Set up variables to avoid a trunk group query for each trunk added
        m_intBoard = -1
        m_intPort = -1
        m_lngNodeTrunkGroup = 0
    End Sub

    Public Sub Add(ByRef dbDatabase As DAO.Database, _
                    ByRef lngDeviceID As Integer, _
                    ByRef intDeviceType As Short, _
                    ByRef intBoard As Short, _
                    ByRef intPort As Short)
        Dim rsTable As DAO.Recordset
        Dim rsFlat As DAO.Recordset

        Dim boolNewSlotPort As Boolean

        Dim qryNodeTrunkGroupSource As DAO.QueryDef
        Dim rsNodeTrunkGroup As DAO.Recordset

        'open the record sets
        rsTable = dbDatabase.OpenRecordset("Trunks", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)
        rsFlat = dbDatabase.OpenRecordset("IPDevices", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)

        'Test to see if the board or port number has changed since the last trunk was added
        boolNewSlotPort = (m_intBoard <> intBoard Or m_intPort <> intPort)

        'Save the board and port numbers
        m_intBoard = intBoard
        m_intPort = intPort

        'If the Slot or Port changed, reset the node trunk group device ID
        If boolNewSlotPort Then
            m_lngNodeTrunkGroup = 0
        End If

        'If it is a node trunk, get the trunk group for the trunk on the node
        If boolNewSlotPort And intDeviceType = DEVICE_TYPE_BCHANNEL Then
            qryNodeTrunkGroupSource = dbDatabase.QueryDefs("QueryNodeTrunkGroupByPort")
            ' Parameters are set by position: 0 is the board, 1 is the port.
            qryNodeTrunkGroupSource.Parameters(0).Value = intBoard
            qryNodeTrunkGroupSource.Parameters(1).Value = intPort
            rsNodeTrunkGroup = qryNodeTrunkGroupSource.OpenRecordset(DAO.RecordsetTypeEnum.dbOpenForwardOnly)

            ' When no node group matches, the cached value stays 0 and the trunk falls back to the
            ' unused CO trunk group.
            If Not rsNodeTrunkGroup.EOF Then
                m_lngNodeTrunkGroup = rsNodeTrunkGroup.Fields("device_id").Value
            End If

            rsNodeTrunkGroup.Close()
        End If

        'write the new recordset
        With rsTable
            .AddNew()
            .fields("device_id").Value = lngDeviceID

            ' A value of 0 means no node trunk group applies.
            If m_lngNodeTrunkGroup = 0 Then
                .fields("trunk_group_device_id").Value = m_lngUnusedCOTrunkGroup
            Else
                .fields("trunk_group_device_id").Value = m_lngNodeTrunkGroup
            End If

            .Update()
        End With

        ' Now add to the IPDevices table for these trunk types
        If intDeviceType = DEVICE_TYPE_MGCP_ENDPOINT Or intDeviceType = DEVICE_TYPE_MGCP_GATEWAY_AND_ENDPOINT Or intDeviceType = DEVICE_TYPE_SIP_TRUNK Then

            With rsFlat
                .AddNew()

                .fields("device_id").Value = lngDeviceID
                .fields("network_group_device_id").Value = m_lngDefaultNetworkGroup
                .fields("remote_server_nat_type").Value = 0

                .Update()

            End With

        End If

        rsTable.Close()
        rsFlat.Close()

    End Sub

End Class
