''' <summary>
''' Raises dnd_messages in the current MetaDatabase.m_rs record to 20 when it is 20 or less,
''' returning an empty string; a value such as 25 stays and is reported in the returned message.
''' </summary>
Class mdDNDMessages
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 20
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("dnd_messages").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("dnd_messages").Value = m_nMax
            Update = ""
        Else
            Update = "DND Messages " & "(Value is " & MetaDatabase.m_rs.Fields("dnd_messages").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
