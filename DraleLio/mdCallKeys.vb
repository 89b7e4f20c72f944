''' <summary>
''' Raises call_keys in the current MetaDatabase.m_rs record to 10 when it is 10 or less, returning
''' an empty string; a value such as 12 stays and is reported in the returned message.
''' </summary>
Class mdCallKeys
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 10
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("call_keys").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("call_keys").Value = m_nMax
            Update = ""
        Else
            Update = "Call Keys " & "(Value is " & MetaDatabase.m_rs.Fields("call_keys").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
