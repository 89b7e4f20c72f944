''' <summary>
''' Raises the "system_forwarding_points" field of MetaDatabase.m_rs to a default of 4; a stored
''' value above 4 is left as it is and reported.
''' </summary>
Class mdSysFwdPoints
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 4
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' An equal value also takes the write, so 4 is rewritten as 4.
        If MetaDatabase.m_rs.Fields("system_forwarding_points").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("system_forwarding_points").Value = m_nMax
            Update = ""
        Else
            Update = "System Forwarding Points (Value is " & MetaDatabase.m_rs.Fields("system_forwarding_points").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
