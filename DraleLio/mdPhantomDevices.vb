''' <summary>
''' The constructor picks m_nMax from the target version and m_nCabinetUpgrade, so both must be set
''' before New. Update raises phantom_devices to m_nMax, or keeps a larger value and reports it.
''' </summary>
Class mdPhantomDevices
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		
		' Only the first two characters of m_strTgtVersion are converted. A version starting "21"
		' uses the limits 64, 64 and 256, while "22" or above uses 75, 175 and 250. CDbl throws if
		' those characters are not numeric.
		If CDbl(Left(m_strTgtVersion, 2)) < 22 Then
			Select Case m_nCabinetUpgrade
				Case 1
					m_nMax = 64
				Case 2
					m_nMax = 64
				Case 3
					m_nMax = 256
			End Select
		Else
			Select Case m_nCabinetUpgrade
				Case 1
					m_nMax = 75
				Case 2
					m_nMax = 175
				Case 3, 4, 5, 6, 7, 8, 9, 10, 11
					m_nMax = 250
			End Select
		End If
		
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("phantom_devices").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("phantom_devices").Value = m_nMax
			Update = ""
		Else
			Update = "Phantom Devices (Value is " & MetaDatabase.m_rs.Fields("phantom_devices").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
