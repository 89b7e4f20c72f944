' Raises hunt_groups on the current MetaDatabase.m_rs record to a limit set by m_nCabinetUpgrade
' (75 or 300), or returns text when the stored value exceeds it.
Imports DraleLio.modGlobal

Class mdHuntGroups
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        ' A value that matches neither case leaves m_nMax at 0, so any positive stored count is
        ' then reported.
        Select Case m_nCabinetUpgrade

            Case Is = 1, 2, 4, 5, 8, 9
                m_nMax = 75
            Case Is = 3, 6, 7, 10, 11
                m_nMax = 300
        End Select

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("hunt_groups").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("hunt_groups").Value = m_nMax
            Update = ""
        Else
            Update = "Hunt Groups " & "(Value is " & MetaDatabase.m_rs.Fields.Item("hunt_groups").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
