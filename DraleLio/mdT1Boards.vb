''' <summary>
''' Overwrites the "t1_boards" field of MetaDatabase.m_rs with 3 or 4, depending on
''' m_nCabinetUpgrade.
''' </summary>
Class mdT1Boards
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
        ' No comparison is made here: any stored value, even a larger one, is replaced, so the
        ' result is always empty.
        MetaDatabase.m_rs.Fields("t1_boards").Value = m_nMax
        Update = ""

    End Function
End Class
