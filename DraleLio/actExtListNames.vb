Class actExtListNames

    Sub Convert()
        Dim nDevID As Integer
        Dim strSQL As String
        Dim exceptionList() As Object
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset

        ' Only exact description matches are renamed. Other descriptions are left as they are.
        strSQL = "UPDATE [Devices] SET [description] = 'All IP/Dgtl Endpts' WHERE [description] = 'Auto: All Keysets'"
        m_dbTarget.Execute(strSQL)

        strSQL = "UPDATE [Devices] SET [description] = 'All Endpoints' WHERE [description] = 'Auto: All Stations'"
        m_dbTarget.Execute(strSQL)

        'Check to see if a def Hunt list exists. This ext is the same
        'for All versions.
        rsTemp = m_dbTarget.OpenRecordset("SELECT * FROM [Devices] WHERE [extension] = 'P0001' And [description] = 'Def DB: All Stations'")
        'If it does,delete it!
        ReDim exceptionList(0)
        If Not rsTemp.EOF Then
            nDevID = CInt(rsTemp.Fields("device_id").Value)
            'Remove the device from the [Devices] table.
            DeleteTableEntry("Devices", nDevID, "device_id")

            'Delete all List records in this new Hunt Group
            DeleteTableEntry("UserExtensionListExtensions", nDevID, "user_extension_list_id")
            DeleteTableEntry("UserExtensionListAgentIDExtensions", nDevID, "user_extension_list_id")

            exceptionList(0) = nDevID
            ' The deleted device's id is passed with a count of 1.
            CleanDatabase(m_dbTarget, exceptionList, 1)
        End If
        rsTemp.Close()
        frMain.IncrementProgress()

    End Sub

    Function GetOperations() As Short
        GetOperations = 1
    End Function

End Class
