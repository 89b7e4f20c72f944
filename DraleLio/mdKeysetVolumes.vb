' Raises keyset_volumes on the current MetaDatabase.m_rs record to 8 when it is 8 or less;
' otherwise the value stays and the returned text, labelled with m_strDigitalEndpointText, gives
' both numbers.
Imports DraleLio.modGlobal

Class mdKeysetVolumes
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        m_nMax = 8
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("keyset_volumes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("keyset_volumes").Value = m_nMax
            Update = ""
        Else
            Update = "IP/" & m_strDigitalEndpointText & " Volumes (Value is " & MetaDatabase.m_rs.Fields.Item("keyset_volumes").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
