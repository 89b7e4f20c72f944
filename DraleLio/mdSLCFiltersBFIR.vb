''' <summary>
''' Update raises slc_bfir_filters in the current MetaDatabase.m_rs record to m_nMax (14) when it is
''' at most 14. For example, 10 becomes 14, while 15 is kept and reported in the returned message.
''' </summary>
Class mdSLCFiltersBFIR
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 14
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slc_bfir_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_bfir_filters").Value = m_nMax
			Update = ""
		Else
			Update = "SLC Filters BFIR (Value is " & MetaDatabase.m_rs.Fields("slc_bfir_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
