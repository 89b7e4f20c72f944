''' <summary>
''' Update raises pnn_hyphenation_indices in the current MetaDatabase.m_rs record to m_nMax (3) when
''' it is at most 3. For example, a stored 2 becomes 3 and Update returns an empty string, while a
''' stored 4 is kept and reported.
''' </summary>
Class mdPNNHyphenIndices
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 3
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("pnn_hyphenation_indices").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("pnn_hyphenation_indices").Value = m_nMax
			Update = ""
		Else
			Update = "PNN Hyphenation Indices (Value is " & MetaDatabase.m_rs.Fields("pnn_hyphenation_indices").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
