''' <summary>
''' Raises the "spids" field of MetaDatabase.m_rs up to a default of 16, unless the stored value
''' already exceeds 16.
''' </summary>
Class mdSPIDs
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 16
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' A stored 10 becomes 16 and the result is empty; a stored 20 is kept and reported.
        If MetaDatabase.m_rs.Fields("spids").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("spids").Value = m_nMax
            Update = ""
        Else
            Update = "SPID/DN/TEI (Value is " & MetaDatabase.m_rs.Fields("spids").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
