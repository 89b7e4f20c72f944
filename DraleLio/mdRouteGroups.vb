''' <summary>
''' Update raises route_groups in the current MetaDatabase.m_rs record to m_nMax (100) when it is at
''' most 100 and returns an empty string. A larger value is kept and reported.
''' </summary>
Class mdRouteGroups
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 100
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("route_groups").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("route_groups").Value = m_nMax
			Update = ""
		Else
			Update = "Route Groups (Value is " & MetaDatabase.m_rs.Fields("route_groups").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
