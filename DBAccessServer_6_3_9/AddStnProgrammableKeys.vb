' Appends a device's default programmable keys by running one of two saved append queries. Init
' looks both queries up once, so it must run before AddAll. AddAll then picks the keyset or
' single-line query, sets its device parameter and executes it.
Imports Microsoft.Office.Interop.Access

Class AddStnProgrammableKeys

    Private m_qrySingleLineQuery As DAO.QueryDef
    Private m_qryKeysetQuery As DAO.QueryDef

    Public Sub Init(ByRef dbDatabase As DAO.Database)
        m_qrySingleLineQuery = dbDatabase.QueryDefs("AppendSingleLineDefaultProgrammableKeys")
        m_qryKeysetQuery = dbDatabase.QueryDefs("AppendKeysetDefaultProgrammableKeys")
    End Sub

    Private Sub Class_Finish()
        m_qrySingleLineQuery = Nothing
        m_qryKeysetQuery = Nothing
    End Sub

    Public Sub AddAll(ByRef boolKeyset As Boolean, ByRef lngDeviceID As Integer)

        Dim qrySourceQuery As DAO.QueryDef

        qrySourceQuery = IIf(boolKeyset, m_qryKeysetQuery, m_qrySingleLineQuery)

        qrySourceQuery.Parameters("device_id_param").Value = lngDeviceID

        qrySourceQuery.Execute()

        ' This clears only the local reference; the member query stays available for later calls.
        qrySourceQuery = Nothing

    End Sub
End Class
