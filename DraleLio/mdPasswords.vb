''' <summary>
''' Update raises passwords in the current MetaDatabase.m_rs record to m_nMax (5) when it is at most
''' 5 and returns an empty string. Otherwise it returns a message naming the stored value.
''' </summary>
Class mdPasswords
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 5
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("passwords").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("passwords").Value = m_nMax
			Update = ""
		Else
			Update = "Passwords (Value is " & MetaDatabase.m_rs.Fields("passwords").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
