''' <summary>
''' Chooses 3 for cabinet upgrades 1 to 3 and 4 for 4 to 11, zero otherwise; Update always
''' overwrites bri_boards with that value without comparing and returns an empty string.
''' </summary>
Class mdBRIBoards
    Public m_nMax As Double

    Private Sub Class_Initialize_Renamed()
        Select Case m_nCabinetUpgrade
            Case 1, 2, 3
                m_nMax = 3
            Case 4, 5, 6, 7, 8, 9, 10, 11
                m_nMax = 4
        End Select
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String
        MetaDatabase.m_rs.Fields("bri_boards").Value = m_nMax
        Update = ""
    End Function
End Class
