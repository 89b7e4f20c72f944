''' <summary>
''' Raises call_cost_rates in the current MetaDatabase.m_rs record to 8 when it is 8 or less,
''' returning an empty string; a value such as 10 stays and is reported in the returned message.
''' </summary>
Class mdCallCostRates
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 8
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("call_cost_rates").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("call_cost_rates").Value = m_nMax
            Update = ""
        Else
            Update = "Call Cost Rates " & "(Value is " & MetaDatabase.m_rs.Fields("call_cost_rates").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
