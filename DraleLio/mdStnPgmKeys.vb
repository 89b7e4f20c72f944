''' <summary>
''' Raises the "station_programmable_keys" field of MetaDatabase.m_rs to a default chosen from the
''' target version, and returns text instead when the stored count is larger.
''' </summary>
Class mdStnPgmKeys
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        ' The first two characters are compared as a number: a version beginning "23" gives 35 and
        ' one beginning "24" gives 45. m_strTgtVersion must be set before construction.
        If Left(m_strTgtVersion, 2) < 24 Then
            m_nMax = 35
        Else
            m_nMax = 45
        End If
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("station_programmable_keys").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("station_programmable_keys").Value = m_nMax
            Update = ""
        Else
            Update = "Station Programmable Keys (Value is " & MetaDatabase.m_rs.Fields("station_programmable_keys").Value & ", Default is " & m_nMax & ")"
        End If

    End Function
End Class
