''' <summary>
''' Raises the "user_extension_lists" field of MetaDatabase.m_rs to 100 unless it already exceeds
''' 100, in which case a description of the value is returned.
''' </summary>
Class mdUserExtLists
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 100
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' A stored 100 is still rewritten.
        If MetaDatabase.m_rs.Fields("user_extension_lists").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("user_extension_lists").Value = m_nMax
            Update = ""
        Else
            Update = "User Extension Lists (Value is " & MetaDatabase.m_rs.Fields("user_extension_lists").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
