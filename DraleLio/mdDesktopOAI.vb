''' <summary>
''' Picks the desktop OAI socket ceiling from the cabinet type at construction; Update then applies
''' it to the current record's socket_max_desktop_oai field in the same way as the agent ID check.
''' </summary>
Class mdDesktopOAI
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        ' Cabinet types 1, 2, 4, 5, 8 and 9 default to 10 sockets; types 3, 6, 7, 10 and 11 to
        ' 255; any other type leaves 0.
        Select Case m_nCabinetUpgrade
            Case 1, 2, 4, 5, 8, 9
                m_nMax = 10
            Case 3, 6, 7, 10, 11
                m_nMax = 255
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        ' The cabinet type is read only here, so it must be set before construction; later changes
        ' leave m_nMax as it was.
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("socket_max_desktop_oai").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("socket_max_desktop_oai").Value = m_nMax
            Update = ""
        Else
            Update = "Socket - Desktop OAI " & "(Value is " & MetaDatabase.m_rs.Fields("socket_max_desktop_oai").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
