' Raises socket_max_message_print on the current MetaDatabase.m_rs record to a limit of 3 or 30
' taken from m_nCabinetUpgrade, e.g. 6 gives 30, or returns text if the stored value is larger.
Imports DraleLio.modGlobal

Class mdMessagePrint
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        ' With no Case Else, unlisted values leave m_nMax at 0.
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

        If MetaDatabase.m_rs.Fields.Item("socket_max_message_print").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("socket_max_message_print").Value = m_nMax
            Update = ""
        Else
            Update = "Socket - Message Print " & "(Value is " & MetaDatabase.m_rs.Fields.Item("socket_max_message_print").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
