''' <summary>
''' Raises area_codes in the current MetaDatabase.m_rs record to the default 800 when it is at or
''' below it, returning an empty string; a larger value is kept and reported in the returned
''' message.
''' </summary>
Class mdAreaCodes
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 800
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("area_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("area_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Area Codes " & "(Value is " & MetaDatabase.m_rs.Fields("area_codes").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
