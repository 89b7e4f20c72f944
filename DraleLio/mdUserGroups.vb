''' <summary>
''' Raises the "users_groups" field of MetaDatabase.m_rs to a default of 8, keeping any larger value
''' and describing it in the result.
''' </summary>
Class mdUserGroups
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 8
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' A stored 5 becomes 8 and the result is empty.
        If MetaDatabase.m_rs.Fields("users_groups").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("users_groups").Value = m_nMax
            Update = ""
        Else
            Update = "User Groups (Value is " & MetaDatabase.m_rs.Fields("users_groups").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
