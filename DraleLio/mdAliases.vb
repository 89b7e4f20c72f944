''' <summary>
''' Raises aliases in the current MetaDatabase.m_rs record to 1000 when it is at or below that,
''' returning an empty string; a value such as 1200 stays and is reported in the returned message.
''' </summary>
Class mdAliases
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 1000
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("aliases").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("aliases").Value = m_nMax
            Update = ""
        Else
            Update = "Aliases " & "(Value is " & MetaDatabase.m_rs.Fields("aliases").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
