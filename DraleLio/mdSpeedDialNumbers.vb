''' <summary>
''' Update raises system_speed_dial_numbers in the current MetaDatabase.m_rs record to m_nMax
''' (1000). For example, a stored 800 becomes 1000 with an empty return, while 1200 is kept and
''' Update returns a message naming both values.
''' </summary>
Class mdSpeedDialNumbers
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 1000
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("system_speed_dial_numbers").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("system_speed_dial_numbers").Value = m_nMax
			Update = ""
		Else
			Update = "System Speed Dial Numbers (Value is " & MetaDatabase.m_rs.Fields("system_speed_dial_numbers").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
