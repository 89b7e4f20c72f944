' Raises the extension_list_extensions field of the current MetaDatabase.m_rs record to a limit
' picked from m_nCabinetUpgrade, or returns a message when the stored value is already above it.
Imports DraleLio.modGlobal

Class mdExtListExtensions
    Public m_nMax As Double
    Private Sub Class_Initialize_Renamed()

        ' Read once at construction; a value outside 1 to 11 matches no case and leaves m_nMax at
        ' 0.
        Select Case m_nCabinetUpgrade

            Case Is = 1, 2, 4, 5, 8, 9
                m_nMax = 10000
            Case Is = 3, 6, 7, 10, 11
                m_nMax = 20000
        End Select

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        If MetaDatabase.m_rs.Fields.Item("extension_list_extensions").Value <= m_nMax Then
            MetaDatabase.m_rs.Fields.Item("extension_list_extensions").Value = m_nMax
            Update = ""
        Else
            Update = "Extension List Extensions " & "(Value is " & MetaDatabase.m_rs.Fields.Item("extension_list_extensions").Value & ", Default is " & m_nMax & ")"
        End If


    End Function

End Class
