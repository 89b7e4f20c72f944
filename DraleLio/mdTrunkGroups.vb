''' <summary>
''' Raises the "trunk_groups" field of MetaDatabase.m_rs to a default of 208, or returns a
''' description when the stored value is larger.
''' </summary>
Class mdTrunkGroups
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 208
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' A stored 300 is kept and reported.
        If MetaDatabase.m_rs.Fields("trunk_groups").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("trunk_groups").Value = m_nMax
            Update = ""
        Else
            Update = "Trunk Groups (Value is " & MetaDatabase.m_rs.Fields("trunk_groups").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
