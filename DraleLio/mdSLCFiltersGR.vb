''' <summary>
''' Update raises slc_gr_filters in the current MetaDatabase.m_rs record to m_nMax (2) when it is at
''' most 2. For example, 1 becomes 2, while 3 is kept and reported in the returned message.
''' </summary>
Class mdSLCFiltersGR
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 2
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slc_gr_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_gr_filters").Value = m_nMax
			Update = ""
		Else
			Update = "SLC Filters GR (Value is " & MetaDatabase.m_rs.Fields("slc_gr_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
