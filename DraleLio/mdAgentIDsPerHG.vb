''' <summary>
''' Picks the default from m_nCabinetUpgrade: 1000 for 1, 2, 4, 5, 8 or 9, and 3000 for 3, 6, 7, 10
''' or 11; any other value leaves it at zero. Update touches agent_ids_per_hunt_group only when the
''' target version is 3.1 or later. It raises a value at or below the default to the default and
''' returns an empty string. A larger value is kept and reported, so 2500 under a 1000 default
''' yields a message. A 3.0 target always returns empty.
''' </summary>
Class mdAgentIDsPerHG
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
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
        If m_majorTgtVersion > 3 Or (m_majorTgtVersion = 3 And m_minorTgtVersion >= 1) Then
            If MetaDatabase.m_rs.Fields("agent_ids_per_hunt_group").Value <= m_nMax Then
                MetaDatabase.m_rs.Fields("agent_ids_per_hunt_group").Value = m_nMax
                Update = ""
            Else
                Update = "Agent IDs per Hunt Group " & "(Value is " & MetaDatabase.m_rs.Fields("agent_ids_per_hunt_group").Value & ", Default is " & m_nMax & ")"
            End If
        Else
            Update = ""
        End If
    End Function
End Class
