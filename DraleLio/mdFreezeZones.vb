' Sets freeze_zones on the current MetaDatabase.m_rs record to 10 when it holds 10 or less; a
' value such as 12 is left and returned as "Freeze Zones (Value is 12, Default is 10)".
Imports DraleLio.modGlobal

Class mdFreezeZones
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 10
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("freeze_zones").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("freeze_zones").Value = m_nMax
            Update = ""
        Else
            Update = "Freeze Zones " & "(Value is " & MetaDatabase.m_rs.Fields.Item("freeze_zones").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
