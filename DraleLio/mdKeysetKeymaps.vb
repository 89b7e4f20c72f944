' Raises keyset_key_maps on the current MetaDatabase.m_rs record to 25 or 26 depending on
' m_strTgtVersion, or reports a larger stored value.
Imports DraleLio.modGlobal

Class mdKeysetKeymaps
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        If Left(m_strTgtVersion, 2) < 24 Then     'version 2.4.*.*
            m_nMax = 25
        Else
            m_nMax = 26
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("keyset_key_maps").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("keyset_key_maps").Value = m_nMax
            Update = ""
        Else
            ' The label includes m_strDigitalEndpointText, so that global must be set when the
            ' message is built.
            Update = "IP/" & m_strDigitalEndpointText & " Keymaps (Value is " & MetaDatabase.m_rs.Fields.Item("keyset_key_maps").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
