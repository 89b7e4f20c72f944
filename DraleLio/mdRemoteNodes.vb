''' <summary>
''' Update raises remote_nodes in the current MetaDatabase.m_rs record to m_nMax (98) when it is at
''' most 98 and returns an empty string. Otherwise it returns a message with the stored value.
''' </summary>
Class mdRemoteNodes
	Public m_nMax As Double
	Private Sub Class_Initialize_Renamed()
		m_nMax = 98
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Function Update() As String
		
		If MetaDatabase.m_rs.Fields("remote_nodes").Value <= m_nMax Then
			MetaDatabase.m_rs.Fields("remote_nodes").Value = m_nMax
			Update = ""
		Else
			Update = "Remote Nodes (Value is " & MetaDatabase.m_rs.Fields("remote_nodes").Value & ", Default is " & m_nMax & ")"
		End If
		
	End Function
End Class
