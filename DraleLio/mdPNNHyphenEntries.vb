''' <summary>
''' Update lifts pnn_hyphen_table_entries in the current record of MetaDatabase.m_rs to m_nMax (25)
''' when it is at most 25 and returns an empty string. A larger value is kept and reported in the
''' returned message.
''' </summary>
Class mdPNNHyphenEntries
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 25
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("pnn_hyphen_table_entries").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("pnn_hyphen_table_entries").Value = m_nMax
			Update = ""
		Else
			Update = "PNN Hyphenation Table Entries (Value is " & MetaDatabase.m_rs.Fields("pnn_hyphen_table_entries").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
