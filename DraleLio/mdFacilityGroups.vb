' Lifts facility_groups on the current MetaDatabase.m_rs record to 100 when it is at or below
' that, returning an empty string; a larger value is kept and described in the returned text.
Imports DraleLio.modGlobal

Class mdFacilityGroups
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 100
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("facility_groups").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("facility_groups").Value = m_nMax
            Update = ""
        Else
            Update = "Facility Groups " & "(Value is " & MetaDatabase.m_rs.Fields.Item("facility_groups").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
