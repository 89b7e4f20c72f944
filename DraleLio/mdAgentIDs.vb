''' <summary>
''' Sets a ceiling for agent IDs from the cabinet type when constructed, then Update raises the
''' current record's agent_ids field to that ceiling or reports a larger stored value.
''' </summary>
Class mdAgentIDs
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        ' Types 1, 2, 4, 5, 8 and 9 default to 1000; types 3, 6, 7, 10 and 11 to 3000; any
        ' other type leaves 0.
        Select Case m_nCabinetUpgrade
            Case 1, 2, 4, 5, 8, 9
                m_nMax = 1000
            Case 3, 6, 7, 10, 11
                m_nMax = 3000
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' A stored 500 against a 1000 ceiling becomes 1000 and returns an empty string; a stored
        ' 1200 is kept and returned in the message.
        If MetaDatabase.m_rs.Fields("agent_ids").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("agent_ids").Value = m_nMax
            Update = ""
        Else
            Update = "Agent IDs " & "(Value is " & MetaDatabase.m_rs.Fields("agent_ids").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
