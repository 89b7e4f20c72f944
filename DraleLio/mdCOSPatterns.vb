''' <summary>
''' Raises cos_pattern_table_size in the current MetaDatabase.m_rs record to 5000 when it is at or
''' below that, returning an empty string; a larger table size is kept and reported with the default
''' in the returned message.
''' </summary>
Class mdCOSPatterns
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 5000
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("cos_pattern_table_size").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("cos_pattern_table_size").Value = m_nMax
            Update = ""
        Else
            Update = "Class of Service Pattern Table Size " & "(Value is " & MetaDatabase.m_rs.Fields("cos_pattern_table_size").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
