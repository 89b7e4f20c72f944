''' <summary>
''' Raises call_cost_factors in the current MetaDatabase.m_rs record to 4 when it is 4 or less,
''' returning an empty string; a value such as 6 stays and is reported in the returned message.
''' </summary>
Class mdCallCostFactors
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 4
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("call_cost_factors").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("call_cost_factors").Value = m_nMax
            Update = ""
        Else
            Update = "Call Cost Factors " & "(Value is " & MetaDatabase.m_rs.Fields("call_cost_factors").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
