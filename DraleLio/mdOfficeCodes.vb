' Raises office_codes on the current MetaDatabase.m_rs record to 800 when it is 800 or less and
' returns an empty string; a larger value is left and described in the returned text.
Imports DraleLio.modGlobal

Class mdOfficeCodes
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 800
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("office_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("office_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Office Codes " & "(Value is " & MetaDatabase.m_rs.Fields.Item("office_codes").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
