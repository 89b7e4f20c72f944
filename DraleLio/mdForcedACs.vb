' Raises forced_account_codes on the current MetaDatabase.m_rs record to 512 when it is at or
' below 512 and returns an empty string; otherwise the field is untouched and the returned text
' carries both values.
Imports DraleLio.modGlobal

Class mdForcedACs
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 512
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("forced_account_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("forced_account_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Forced Account Codes " & "(Value is " & MetaDatabase.m_rs.Fields.Item("forced_account_codes").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
