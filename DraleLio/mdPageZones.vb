''' <summary>
''' The constructor reads m_nCabinetUpgrade, so that value must be set before New. Update then
''' raises page_zones to m_nMax, or keeps a larger stored value and reports it.
''' </summary>
Class mdPageZones
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		' Upgrade 3 gives 50 and upgrade 4 gives 10. A value matching no case leaves m_nMax at 0.
		Select Case m_nCabinetUpgrade
			Case 1, 2, 4, 5, 8, 9
				m_nMax = 10
			Case 3, 6, 7, 10, 11
				m_nMax = 50
		End Select
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("page_zones").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("page_zones").Value = m_nMax
			Update = ""
		Else
			Update = "Page Zones (Value is " & MetaDatabase.m_rs.Fields("page_zones").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
