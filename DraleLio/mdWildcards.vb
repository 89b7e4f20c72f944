''' <summary>
''' Raises the "wildcards" field of MetaDatabase.m_rs to a default of 9, unless the stored value is
''' higher, in which case that value is reported instead.
''' </summary>
Class mdWildcards
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 9
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("wildcards").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("wildcards").Value = m_nMax
            Update = ""
        Else
            Update = "Wildcards (Value is " & MetaDatabase.m_rs.Fields("wildcards").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
