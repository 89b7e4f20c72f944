' Sets network_groups on the current MetaDatabase.m_rs record to 128 if it is 128 or less; a value
' such as 200 is kept and returned as "Network Groups (Value is 200, Default is 128)".
Imports DraleLio.modGlobal

Class mdNetworkGroups
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 128
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("network_groups").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("network_groups").Value = m_nMax
            Update = ""
        Else
            Update = "Network Groups " & "(Value is " & MetaDatabase.m_rs.Fields.Item("network_groups").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
