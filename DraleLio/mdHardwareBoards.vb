' Overwrites hardware_boards on the current MetaDatabase.m_rs record with m_nMaxBoards, copied at
' construction, whatever the stored value; Update always returns an empty string.
Imports DraleLio.modGlobal

Class mdHardwareBoards
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = m_nMaxBoards
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        MetaDatabase.m_rs.Fields.Item("hardware_boards").Value = m_nMax
        Update = ""

    End Function

End Class
