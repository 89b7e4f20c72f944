''' <summary>
''' Raises dss_keys in the current MetaDatabase.m_rs record to 240 when it is 240 or less, returning
''' an empty string; a value such as 300 stays and is reported in the returned message.
''' </summary>
Class mdDSSKeys
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 240
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("dss_keys").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("dss_keys").Value = m_nMax
            Update = ""
        Else
            Update = "DSS Keys " & "(Value is " & MetaDatabase.m_rs.Fields("dss_keys").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
