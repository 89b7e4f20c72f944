Friend Class actLicense

    Public Sub Convert()
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset

        'Set the Software License numbers to enable the maximum capacity
        rs = m_dbTarget.OpenRecordset("SoftwareLicenseInfo")

        ' Only the current row is edited, which is the first row the recordset opens on. An empty
        ' table would make Edit fail.
        rs.Edit()

        ' These are fixed values written over whatever the source held, not values taken from it.
        rs.Fields("cat_A_endpoints").Value = 25
        rs.Fields("enable_ip_endpoints").Value = True
        rs.Fields("bvm_ports").Value = 4
        rs.Fields("enable_dei_one").Value = True
        rs.Fields("enable_dei_two").Value = True
        rs.Fields("pri_count").Value = 3
        rs.Fields("max_sip_trunks").Value = 25
        rs.Fields("max_networking_voips").Value = 3
        rs.Fields("max_ip_devices").Value = 275
        rs.Fields("max_devices").Value = 256
        rs.Fields("cpu_type").Value = 12 'VP_CPU_VP4080D
        rs.Fields("mac_address").Value = "00.00.00.00.00.00"

        rs.Update()

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function

End Class
