''' <summary>
''' Raises call_cost_tables in the current MetaDatabase.m_rs record to 25 when it is 25 or less,
''' returning an empty string; a value such as 30 stays and is reported in the returned message.
''' </summary>
Class mdCallCostTables
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 25
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("call_cost_tables").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("call_cost_tables").Value = m_nMax
            Update = ""
        Else
            Update = "Call Cost Tables " & "(Value is " & MetaDatabase.m_rs.Fields("call_cost_tables").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
