''' <summary>
''' Update raises slm4_boards in the current MetaDatabase.m_rs record to m_nMax (1) when it is at
''' most 1 and returns an empty string. A larger value is kept and reported as "SLM-4 Boards".
''' </summary>
Class mdSLM4Boards
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 1
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slm4_boards").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slm4_boards").Value = m_nMax
			Update = ""
		Else
			Update = "SLM-4 Boards (Value is " & MetaDatabase.m_rs.Fields("slm4_boards").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
