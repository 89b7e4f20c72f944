''' <summary>
''' Update sets pnn_hyphenation_tables in the current MetaDatabase.m_rs record to m_nMax (25) when
''' the stored value is at most 25 and returns an empty string. A larger value is left as it is and
''' described in the returned message.
''' </summary>
Class mdPNNHyphenTables
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 25
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("pnn_hyphenation_tables").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("pnn_hyphenation_tables").Value = m_nMax
			Update = ""
		Else
			Update = "PNN Hyphenation Tables (Value is " & MetaDatabase.m_rs.Fields("pnn_hyphenation_tables").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
