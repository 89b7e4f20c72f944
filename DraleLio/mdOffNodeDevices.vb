' Raises off_node_devices on the current MetaDatabase.m_rs record to 15000 or 25000, chosen by
' m_nCabinetUpgrade when the object is built, or returns text when the stored value exceeds it.
Imports DraleLio.modGlobal

Class mdOffNodeDevices
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        ' Any unlisted value leaves m_nMax at 0.
        Select Case m_nCabinetUpgrade

            Case Is = 1, 2, 4, 5, 8, 9
                m_nMax = 15000
            Case Is = 3, 6, 7, 10, 11
                m_nMax = 25000
        End Select

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("off_node_devices").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("off_node_devices").Value = m_nMax
            Update = ""
        Else
            Update = "Off-Node Devices " & "(Value is " & MetaDatabase.m_rs.Fields.Item("off_node_devices").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
