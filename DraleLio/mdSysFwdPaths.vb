''' <summary>
''' Raises the "system_forwarding_paths" field of MetaDatabase.m_rs to 200 when it is at or below
''' 200; otherwise it leaves the field alone and returns a description.
''' </summary>
Class mdSysFwdPaths
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 200
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("system_forwarding_paths").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("system_forwarding_paths").Value = m_nMax
            Update = ""
        Else
            ' Non-empty text signals that the field was not changed.
            Update = "System Forwarding Paths (Value is " & MetaDatabase.m_rs.Fields("system_forwarding_paths").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
