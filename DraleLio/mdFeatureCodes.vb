' Raises feature_codes on the current MetaDatabase.m_rs record to a limit chosen from the target
' version, or reports a stored value above that limit. m_strTgtVersion must be set before New,
' which fixes the limit.
Imports DraleLio.modGlobal

Class mdFeatureCodes
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()
        ' The first two characters are converted to a number for each comparison, so "35" falls
        ' past 30 and 32 but under 40, giving 147.
        If Left(m_strTgtVersion, 2) < 30 Then
            m_nMax = 138
        Else
            If Left(m_strTgtVersion, 2) < 32 Then 'version 3.0.*.*
                m_nMax = 142
            Else
                If Left(m_strTgtVersion, 2) < 40 Then 'version 3.2.*.*
                    m_nMax = 147
                Else
                    If Left(m_strTgtVersion, 2) < 50 Then 'version 4.0.*.*
                        m_nMax = 148
                    Else
                        m_nMax = 149 'version 5.0.*.*
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("feature_codes").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("feature_codes").Value = m_nMax
            Update = ""
        Else
            Update = "Feature Codes " & "(Value is " & MetaDatabase.m_rs.Fields.Item("feature_codes").Value & ", Default is " & m_nMax & ")"
        End If

    End Function

End Class
