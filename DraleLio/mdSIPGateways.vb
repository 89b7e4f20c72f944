''' <summary>
''' Update always writes m_nMax (10) into sip_gateways of the current MetaDatabase.m_rs record and
''' returns an empty string, whatever value was stored before.
''' </summary>
Class mdSIPGateways
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 10
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		MetaDatabase.m_rs.Fields("sip_gateways").Value = m_nMax
		Update = ""
		
	End Function
End Class
