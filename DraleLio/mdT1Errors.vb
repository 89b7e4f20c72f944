''' <summary>
''' Raises the "t1_error_conditions" field of MetaDatabase.m_rs to 7 unless it is already higher, in
''' which case the field stays as it is and a message is returned.
''' </summary>
Class mdT1Errors
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 7
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("t1_error_conditions").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("t1_error_conditions").Value = m_nMax
            Update = ""
        Else
            Update = "T1 Error Conditions (Value is " & MetaDatabase.m_rs.Fields("t1_error_conditions").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
