' Raises ip_voice_channels on the current MetaDatabase.m_rs record to a limit that grows with
' m_nCabinetUpgrade, or reports a stored value above it.
Imports DraleLio.modGlobal

Class mdIPVoiceChannels
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        ' 1 gives 75, 2 gives 175, 3 to 11 give 250; anything else leaves m_nMax at 0.
        Select Case m_nCabinetUpgrade

            Case Is = 1
                m_nMax = 75
            Case Is = 2
                m_nMax = 175
            Case 3 To 11    'more than 2 cabs
                m_nMax = 250
        End Select

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("ip_voice_channels").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("ip_voice_channels").Value = m_nMax
            Update = ""
        Else
            Update = "IP Voice Channels " & "(Value is " & MetaDatabase.m_rs.Fields.Item("ip_voice_channels").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
