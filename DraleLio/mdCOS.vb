''' <summary>
''' Raises class_of_services in the current MetaDatabase.m_rs record to 16 when it is 16 or less,
''' returning an empty string; a value such as 20 is left alone and reported in the returned
''' message.
''' </summary>
Class mdCOS
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 16
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("class_of_services").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("class_of_services").Value = m_nMax
            Update = ""
        Else
            Update = "Classes of Service " & "(Value is " & MetaDatabase.m_rs.Fields("class_of_services").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
