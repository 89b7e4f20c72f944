' Raises facility_group_dial_rules on the current MetaDatabase.m_rs record to 100, or returns a
' description when the stored value is higher, e.g. 120 gives "(Value is 120, Default is 100)".
Imports DraleLio.modGlobal

Class mdFacDialRules
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 100
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("facility_group_dial_rules").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("facility_group_dial_rules").Value = m_nMax
            Update = ""
        Else
            Update = "Facility Group Dial Rules " & "(Value is " & MetaDatabase.m_rs.Fields.Item("facility_group_dial_rules").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
