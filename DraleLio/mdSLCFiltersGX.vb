''' <summary>
''' Applies the same ceiling of 2 to the slc_gx_filters field of MetaDatabase.m_rs, writing 2 over
''' any value not above it and describing larger values instead.
''' </summary>
Class mdSLCFiltersGX
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 2
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		' An empty string return means the field now holds exactly 2.
		If MetaDatabase.m_rs.Fields("slc_gx_filters").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("slc_gx_filters").Value = m_nMax
			Update = ""
		Else
			' Non-empty text means the stored value exceeded m_nMax and was not changed, e.g. 4
			' gives "Value is 4, Default is 2".
			Update = "SLC Filters GX (Value is " & MetaDatabase.m_rs.Fields("slc_gx_filters").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
