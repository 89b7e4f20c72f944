''' <summary>
''' Raises call_routing_tables in the current MetaDatabase.m_rs record to 15 when it is 15 or less,
''' returning an empty string; a value such as 20 is kept and reported with the default in the
''' returned message.
''' </summary>
Class mdCallRouteTables
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 15
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("call_routing_tables").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("call_routing_tables").Value = m_nMax
            Update = ""
        Else
            Update = "Call Routing Tables " & "(Value is " & MetaDatabase.m_rs.Fields("call_routing_tables").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
