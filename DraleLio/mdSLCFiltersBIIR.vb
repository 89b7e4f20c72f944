''' <summary>
''' Raises the slc_biir_filters field of the shared MetaDatabase.m_rs record to the ceiling m_nMax
''' (2) when at or below it, otherwise returns a message quoting both numbers.
''' </summary>
Class mdSLCFiltersBIIR
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 2
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		' Counts of 0, 1 or 2 all become 2; anything larger is reported instead.
		If MetaDatabase.m_rs.Fields("slc_biir_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_biir_filters").Value = m_nMax
			Update = ""
		Else
			' Values above the ceiling are left untouched; for example 5 yields "SLC Filters BIIR
			' (Value is 5, Default is 2)".
			Update = "SLC Filters BIIR (Value is " & MetaDatabase.m_rs.Fields("slc_biir_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
