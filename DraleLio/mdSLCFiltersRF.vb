''' <summary>
''' Update raises slc_rf_filters in the current MetaDatabase.m_rs record to m_nMax (14) when it is
''' at most 14. For example, 14 stays 14 with an empty return, while 20 is kept and reported.
''' </summary>
Class mdSLCFiltersRF
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 14
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slc_rf_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_rf_filters").Value = m_nMax
			Update = ""
		Else
			Update = "SLC Filters RF (Value is " & MetaDatabase.m_rs.Fields("slc_rf_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
