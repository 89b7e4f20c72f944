''' <summary>
''' Picks the SMDR socket ceiling once, when constructed, from m_nCabinetUpgrade, so later changes
''' to that value don't alter m_nMax; Update then raises lower socket_max_smdr values or reports
''' higher ones.
''' </summary>
Class mdSMDR
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		' Sizes 3, 6, 7, 10 and 11 allow 30 sockets; sizes outside 1 to 11 leave m_nMax at 0.
		Select Case m_nCabinetUpgrade
			Case 1, 2, 4, 5, 8, 9
				m_nMax = 3
			Case 3, 6, 7, 10, 11
				m_nMax = 30
		End Select
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		' With m_nMax at 3, a stored 5 is reported as "Value is 5, Default is 3"; with m_nMax left
		' at 0, any positive value is reported.
		If MetaDatabase.m_rs.Fields("socket_max_smdr").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("socket_max_smdr").Value = m_nMax
			Update = ""
		Else
			Update = "Socket - SMDR (Value is " & MetaDatabase.m_rs.Fields("socket_max_smdr").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
