''' <summary>
''' Update raises slc_zf_filters in the current MetaDatabase.m_rs record to m_nMax (15) when it is
''' at most 15. For example, 5 becomes 15, while 16 is kept and reported in the returned message.
''' </summary>
Class mdSLCFiltersZF
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 15
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slc_zf_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_zf_filters").Value = m_nMax
			Update = ""
		Else
			Update = "SLC Filters ZF (Value is " & MetaDatabase.m_rs.Fields("slc_zf_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
