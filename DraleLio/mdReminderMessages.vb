''' <summary>
''' Update raises reminder_messages in the current MetaDatabase.m_rs record to m_nMax (20) when it
''' is at most 20 and returns an empty string. A larger value is kept and reported in the message.
''' </summary>
Class mdReminderMessages
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 20
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("reminder_messages").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("reminder_messages").Value = m_nMax
			Update = ""
		Else
			Update = "Reminder Messages (Value is " & MetaDatabase.m_rs.Fields("reminder_messages").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
