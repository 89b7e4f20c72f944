''' <summary>
''' Raises the "station_forwarding_paths" field of MetaDatabase.m_rs to a default of 3; a larger
''' stored value is kept and described in the returned text instead.
''' </summary>
Class mdStnFwdPaths
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 3
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' Any stored value up to 3, such as 1, ends as 3.
        If MetaDatabase.m_rs.Fields("station_forwarding_paths").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("station_forwarding_paths").Value = m_nMax
            Update = ""
        Else
            Update = "Station Forwarding Paths (Value is " & MetaDatabase.m_rs.Fields("station_forwarding_paths").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
