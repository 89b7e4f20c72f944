''' <summary>
''' Update raises route_group_facility_groups in the current MetaDatabase.m_rs record to m_nMax (32)
''' when it is at most 32. For example, a stored 40 is kept and Update returns "Route Group Facility
''' Groups (Value is 40, Default is 32)".
''' </summary>
Class mdRouteGroupFACs
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 32
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("route_group_facility_groups").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("route_group_facility_groups").Value = m_nMax
			Update = ""
		Else
			Update = "Route Group Facility Groups (Value is " & MetaDatabase.m_rs.Fields("route_group_facility_groups").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
