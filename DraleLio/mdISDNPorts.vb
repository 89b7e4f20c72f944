' Raises isdn_ports on the current MetaDatabase.m_rs record to 73 when it holds 73 or less and
' returns an empty string; a larger value is kept and the returned text shows both numbers.
Imports DraleLio.modGlobal

Class mdISDNPorts
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        m_nMax = 73

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("isdn_ports").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("isdn_ports").Value = m_nMax
            Update = ""
        Else
            Update = "ISDN Ports " & "(Value is " & MetaDatabase.m_rs.Fields.Item("isdn_ports").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
