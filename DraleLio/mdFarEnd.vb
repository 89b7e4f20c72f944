' Sets far_end_decoupling on the current MetaDatabase.m_rs record to 20 when the stored value is
' 20 or less; a higher value stays and Update returns text naming both numbers.
Imports DraleLio.modGlobal

Class mdFarEnd
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 20
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("far_end_decoupling").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("far_end_decoupling").Value = m_nMax
            Update = ""
        Else
            Update = "Far End Decoupling " & "(Value is " & MetaDatabase.m_rs.Fields.Item("far_end_decoupling").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
