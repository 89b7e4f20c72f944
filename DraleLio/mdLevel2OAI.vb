' Raises socket_max_level2_oai on the current MetaDatabase.m_rs record to 3 or 30, chosen from
' m_nCabinetUpgrade at construction, or returns text when the stored value is above the limit.
Imports DraleLio.modGlobal

Class mdLevel2OAI
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        ' Values outside both lists leave m_nMax at 0.
        Select Case m_nCabinetUpgrade

            Case Is = 1, 2, 4, 5, 8, 9
                m_nMax = 3
            Case Is = 3, 6, 7, 10, 11
                m_nMax = 30
        End Select

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("socket_max_level2_oai").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("socket_max_level2_oai").Value = m_nMax
            Update = ""
        Else
            Update = "Socket - Level 2 OAI " & "(Value is " & MetaDatabase.m_rs.Fields.Item("socket_max_level2_oai").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
