''' <summary>
''' Raises the "wildcard_table_size" field of MetaDatabase.m_rs to 5200; a larger stored size is
''' left alone and reported in the returned text.
''' </summary>
Class mdWildcardEntries
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 5200
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' For example, 6000 stays and is reported, while 4000 becomes 5200.
        If MetaDatabase.m_rs.Fields("wildcard_table_size").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("wildcard_table_size").Value = m_nMax
            Update = ""
        Else
            Update = "Wildcard Table Size (Value is " & MetaDatabase.m_rs.Fields("wildcard_table_size").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
