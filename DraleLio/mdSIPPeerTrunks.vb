''' <summary>
''' The constructor reads m_nCabinetUpgrade: upgrade 1 gives 25, upgrade 2 gives 50 and upgrades
''' 3–11 give 100. Update raises sip_peer_trunks to m_nMax, or keeps a larger value and reports it.
''' </summary>
Class mdSIPPeerTrunks
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		Select Case m_nCabinetUpgrade
			Case 1
				m_nMax = 25
			Case 2
				m_nMax = 50
			Case 3, 4, 5, 6, 7, 8, 9, 10, 11
				m_nMax = 100
		End Select
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		' When this test fails, the field is untouched and Update returns Nothing, because its
		' String result is never assigned.
		If (m_majorTgtVersion >= 3 And m_minorTgtVersion >= 0) Then
			If MetaDatabase.m_rs.Fields("sip_peer_trunks").Value <= m_nMax Then
				MetaDatabase.m_rs.Fields("sip_peer_trunks").Value = m_nMax
				Update = ""
			Else
				Update = "SIP Peer Trunks (Value is " & MetaDatabase.m_rs.Fields("sip_peer_trunks").Value & ", Default is " & m_nMax & ")"
			End If
		End If
		
	End Function
End Class
