''' <summary>
''' Sets the "station_trunk_devices" field of MetaDatabase.m_rs to a cabinet-dependent default of
''' 256 or 512, unless the stored count is already larger, in which case the count is reported.
''' </summary>
Class mdStationTrunk
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        ' m_nCabinetUpgrade must be set before construction; a value outside 1 to 11 leaves m_nMax
        ' at 0.
        Select Case m_nCabinetUpgrade
            Case 1, 2, 4, 5, 8, 9
                m_nMax = 256
            Case 3, 6, 7, 10, 11
                m_nMax = 512
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("station_trunk_devices").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("station_trunk_devices").Value = m_nMax
            Update = ""
        Else
            Update = "IP Endpoint/Trunk Devices (Value is " & MetaDatabase.m_rs.Fields("station_trunk_devices").Value & ", Default is " & m_nMax & ")"
        End If

    End Function
End Class
