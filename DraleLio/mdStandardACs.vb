''' <summary>
''' Lifts the "standard_account_codes" field of MetaDatabase.m_rs to 512, leaving any larger value
''' untouched and describing it in the returned text.
''' </summary>
Class mdStandardACs
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 512
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' An empty result means the field now holds 512; any other text names the field, its stored
    ''' value and the default.
    ''' </summary>
    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("standard_account_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("standard_account_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Standard Account Codes (Value is " & MetaDatabase.m_rs.Fields("standard_account_codes").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
