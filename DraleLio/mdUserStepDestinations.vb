''' <summary>
''' Raises the "user_step_destinations" field of MetaDatabase.m_rs to 11, or leaves a larger value
''' in place and returns text naming it and the default.
''' </summary>
Class mdUserStepDestinations
    Public m_nMax As Double

    Public Sub New()
        MyBase.New()

        m_nMax = 11
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("user_step_destinations").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("user_step_destinations").Value = m_nMax
            Update = ""
        Else
            Update = "User Step Destinations (Value is " & MetaDatabase.m_rs.Fields("user_step_destinations").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
