''' <summary>
''' Update raises slc_xf_filters in the current MetaDatabase.m_rs record to m_nMax (12) when it is
''' at most 12. For example, 8 becomes 12, while 13 is kept and reported in the returned message.
''' </summary>
Class mdSLCFiltersXF
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 12
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slc_xf_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_xf_filters").Value = m_nMax
			Update = ""
		Else
			Update = "SLC Filters XF (Value is " & MetaDatabase.m_rs.Fields("slc_xf_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
