''' <summary>
''' Changes every Keysets row whose attached device type is 2 to type 0. When a log file is set,
''' each change is logged with the device's extension. Progress advances one step, as GetOperations
''' reports.
''' </summary>
Class actEndpoints

    Sub Convert()

        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsTemp2 As Microsoft.Office.Interop.Access.Dao.Recordset

        rsTemp = m_dbTarget.OpenRecordset("SELECT * FROM [Keysets] WHERE [attached_device_type_id] = 2")

        Do Until rsTemp.EOF
            rsTemp.Edit()
            rsTemp.Fields("attached_device_type_id").Value = 0
            rsTemp.Update()
            If m_strLogFile <> "" Then
                ' The extension lookup runs once per changed row and only while logging, because
                ' Keysets holds just the device_id.
                rsTemp2 = m_dbTarget.OpenRecordset("SELECT [extension] FROM [Devices] WHERE [device_id] = " & rsTemp.Fields("device_id").Value)
                m_ioLogFile.WriteLine("    For " & m_strDigitalEndpointText & " " & rsTemp2.Fields("extension").Value & ": Attached Device was converted from Desktop Interface to None")
                rsTemp2.Close()
            End If
            rsTemp.MoveNext()
        Loop
        rsTemp.Close()
        frMain.IncrementProgress()
    End Sub

    Function GetOperations() As Short
        GetOperations = 1
    End Function

End Class
