''' <summary>
''' Raises the "user_destinations" field of MetaDatabase.m_rs to 11, and reports instead of writing
''' when the stored value exceeds 11.
''' </summary>
Class mdUserDestinations
    Public m_nMax As Double

    Public Sub New()
        MyBase.New()

        m_nMax = 11
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("user_destinations").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("user_destinations").Value = m_nMax
            Update = ""
        Else
            ' The message quotes the stored value, which is left unchanged.
            Update = "User Destinations (Value is " & MetaDatabase.m_rs.Fields("user_destinations").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
