''' <summary>
''' Raises call_logging_entries in the current MetaDatabase.m_rs record to 6000 when it is at or
''' below that, returning an empty string; a value such as 8000 is kept and reported in the returned
''' message.
''' </summary>
Class mdCallLogEntries
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        m_nMax = 6000
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        If MetaDatabase.m_rs.Fields("call_logging_entries").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields("call_logging_entries").Value = m_nMax
            Update = ""
        Else
            Update = "Call Logging Entries " & "(Value is " & MetaDatabase.m_rs.Fields("call_logging_entries").Value & ", Default is " & m_nMax & ")"
        End If
    End Function
End Class
