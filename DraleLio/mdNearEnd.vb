' Raises near_end_decoupling on the current MetaDatabase.m_rs record to 9 when it holds 9 or less,
' returning an empty string; a larger value is kept and reported with the default in the returned
' text.
Imports DraleLio.modGlobal

Class mdNearEnd
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 9
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("near_end_decoupling").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("near_end_decoupling").Value = m_nMax
            Update = ""
        Else
            Update = "Near End Decoupling " & "(Value is " & MetaDatabase.m_rs.Fields.Item("near_end_decoupling").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
