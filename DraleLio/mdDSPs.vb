''' <summary>
''' Raises dsps in the current MetaDatabase.m_rs record to 4 when it is 4 or less, returning an
''' empty string; a value such as 5 stays and is reported in the returned message.
''' </summary>
Class mdDSPs
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 4
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("dsps").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("dsps").Value = m_nMax
            Update = ""
        Else
            Update = "DSPs " & "(Value is " & MetaDatabase.m_rs.Fields("dsps").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
