''' <summary>
''' Raises extended_area_codes in the current MetaDatabase.m_rs record to 6 when it is 6 or less,
''' returning an empty string; a value such as 8 is kept and reported with the default in the
''' returned message.
''' </summary>
Class mdExtendedAreaCodes
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 6
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("extended_area_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("extended_area_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Extended Area Codes " & "(Value is " & MetaDatabase.m_rs.Fields("extended_area_codes").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
