' Writes 1 to page_ports on the current MetaDatabase.m_rs record regardless of its stored value;
' Update always returns an empty string.
Imports DraleLio.modGlobal

Class mdPagePorts
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 1
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        MetaDatabase.m_rs.Fields.Item("page_ports").Value = m_nMax
        Update = ""
    End Function


End Class
