Class mdSystemMonitor
    ''' <summary>
    ''' Stays 0 when m_nCabinetUpgrade matches none of the listed cases, because no Case Else
    ''' assigns it.
    ''' </summary>
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        ' Set m_nCabinetUpgrade before construction; 3, 6, 7, 10 and 11 allow 30 sockets, other
        ' values from 1 to 11 allow 3.
        Select Case m_nCabinetUpgrade
            Case 1, 2, 4, 5, 8, 9
                m_nMax = 3
            Case 3, 6, 7, 10, 11
                m_nMax = 30
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' A stored value at or below m_nMax is raised to m_nMax, and an empty string is returned.
        ' With m_nMax 3, a stored 2 becomes 3, while a stored 5 is left unchanged and described in
        ' the returned text.
        If MetaDatabase.m_rs.Fields("socket_max_system_monitor").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("socket_max_system_monitor").Value = m_nMax
            Update = ""
        Else
            Update = "Socket - System Monitor (Value is " & MetaDatabase.m_rs.Fields("socket_max_system_monitor").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
