''' <summary>
''' Update raises single_line_programmable_keys in the current MetaDatabase.m_rs record to m_nMax
''' (9) when it is at most 9. For example, a stored 12 is kept and Update returns "Single Line
''' Programmable Keys (Value is 12, Default is 9)".
''' </summary>
Class mdSLPgmKeys
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 9
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("single_line_programmable_keys").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("single_line_programmable_keys").Value = m_nMax
			Update = ""
		Else
			Update = "Single Line Programmable Keys (Value is " & MetaDatabase.m_rs.Fields("single_line_programmable_keys").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
