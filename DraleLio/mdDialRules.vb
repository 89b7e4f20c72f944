''' <summary>
''' Raises dial_rules in the current MetaDatabase.m_rs record to 32 when it is 32 or less, returning
''' an empty string; a value such as 40 stays and is reported in the returned message.
''' </summary>
Class mdDialRules
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 32
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("dial_rules").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("dial_rules").Value = m_nMax
            Update = ""
        Else
            Update = "Dial Rules " & "(Value is " & MetaDatabase.m_rs.Fields("dial_rules").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
