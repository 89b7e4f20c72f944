''' <summary>
''' Raises the current record's abs_pattern_table_size in MetaDatabase.m_rs to the 2704 default when
''' it is at or below that, returning an empty string; a larger value is left unchanged and
''' described in the returned message.
''' </summary>
Class mdAbsPatterns
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 2704
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("abs_pattern_table_size").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("abs_pattern_table_size").Value = m_nMax
            Update = ""
        Else
            Update = "Absorbed Digit Patterns " & "(Value is " & MetaDatabase.m_rs.Fields("abs_pattern_table_size").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
