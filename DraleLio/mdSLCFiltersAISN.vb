''' <summary>
''' Update raises slc_aisn_filters in the current MetaDatabase.m_rs record to m_nMax (1) when it is
''' at most 1. For example, 0 becomes 1, while 2 is kept and reported in the returned message.
''' </summary>
Class mdSLCFiltersAISN
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 1
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("slc_aisn_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_aisn_filters").Value = m_nMax
			Update = ""
		Else
			Update = "SLC Filters AISN (Value is " & MetaDatabase.m_rs.Fields("slc_aisn_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
