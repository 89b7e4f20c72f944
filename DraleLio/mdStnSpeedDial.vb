''' <summary>
''' Raises the "station_speed_dial_numbers" field of MetaDatabase.m_rs to a default of 10, keeping
''' and reporting any larger stored value.
''' </summary>
Class mdStnSpeedDial
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 10
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        ' For example, a stored 12 stays 12 and the result reads "Value is 12, Default is 10".
        If MetaDatabase.m_rs.Fields("station_speed_dial_numbers").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("station_speed_dial_numbers").Value = m_nMax
            Update = ""
        Else
            Update = "Station Speed Dial Numbers (Value is " & MetaDatabase.m_rs.Fields("station_speed_dial_numbers").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
