' Raises keyset_keys on the current MetaDatabase.m_rs record to a limit picked from the first two
' characters of m_strTgtVersion, or reports a larger stored value with m_strDigitalEndpointText in
' the label.
Imports DraleLio.modGlobal

Class mdKeysetKeys
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        ' Converted to a number: below 24 gives 100, 24 to 31 gives 112, 32 and up gives 118.
        If Left(m_strTgtVersion, 2) < 24 Then     'version 2.4.*.*
            m_nMax = 100
        Else
            If Left(m_strTgtVersion, 2) < 32 Then   'version 3.2.*.*
                m_nMax = 112
            Else
                m_nMax = 118        'wll be too big if UpgradeKeyset DLL is used
            End If
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("keyset_keys").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("keyset_keys").Value = m_nMax
            Update = ""
        Else
            Update = "IP/" & m_strDigitalEndpointText & " Keys (Value is " & MetaDatabase.m_rs.Fields.Item("keyset_keys").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
