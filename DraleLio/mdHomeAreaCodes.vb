' Raises home_area_codes on the current MetaDatabase.m_rs record to 16 when it is 16 or less,
' returning an empty string; a larger stored value is kept and described in the returned text.
Imports DraleLio.modGlobal

Class mdHomeAreaCodes
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 16
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("home_area_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("home_area_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Home Area Codes " & "(Value is " & MetaDatabase.m_rs.Fields.Item("home_area_codes").Value & ", Default is " & m_nMax & ")"
        End If

    End Function


End Class
