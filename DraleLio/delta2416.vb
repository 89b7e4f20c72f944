' Copies IP settings inside the target database, but only when m_nTargetCPUType is 879 or 990.
' From the CpcIPPorts row joined to a device of type 722, it takes the default subnet mask and
' gateway and writes them to the IPConnections row of the type 845 board in slot 9. For type 990
' only, it also copies the listening port, SSH, web server and DHCP settings into IPSSettings row
' 1. Other CPU types change nothing, but progress still advances once, and HandleWay closes any
' recordset left open.
Option Explicit On
Imports Microsoft.Office.Interop.Access

Class delta2416
    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String
        Return "2.4.1.6"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function

    Public Function PertainsToMinorVersion() As Integer
        Return 4
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        Return 1
    End Function

    Public Function PertainsToBuildID() As Integer
        Return 6
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Dao.Database, ByRef dbTgt As Dao.Database, ByRef frController As frMain)
        On Error GoTo ErrorHandler

        Dim bDHCP As Boolean
        Dim bSSHServer As Boolean
        Dim bWebServer As Boolean
        Dim nListenPort As Integer
        Dim nSSHListenPort As Integer
        Dim nWebListenPort As Integer
        Dim strDefIPAddress As String
        Dim strDefSubnetMask As String
        Dim strSQL As String
        Dim recIPPort As Dao.Recordset
        Dim recIPSPort As Dao.Recordset
        Dim recIPSSettings As Dao.Recordset

        ' Both CPU types read the same source row; only 990 goes on to fill IPSSettings.
        If ((m_nTargetCPUType = 879) Or (m_nTargetCPUType = 990)) Then
            ' Get the general IP data
            strSQL = "SELECT * FROM CpcIPPorts INNER JOIN Devices ON CpcIPPorts.device_id = Devices.device_id WHERE Devices.device_type = 722"
            recIPPort = dbTgt.OpenRecordset(strSQL)

            If Not recIPPort.EOF Then
                ' Only the first row of each query is read or edited. If the source query returns
                ' no row, nothing below is touched.
                strDefSubnetMask = recIPPort.Fields("[default_network_subnet_mask]").Value
                strDefIPAddress = recIPPort.Fields("[default_ip_gateway_address]").Value

                ' Copy the T1 values to the IPS record
                strSQL = "SELECT * FROM IPConnections INNER JOIN (Boards INNER JOIN PhysicalDevices ON Boards.board_id = PhysicalDevices.board_id) ON IPConnections.device_id = PhysicalDevices.device_id WHERE (Boards.type_id = 845 AND Boards.slot_number = 9)"
                recIPSPort = dbTgt.OpenRecordset(strSQL)

                ' Set the IPSPort values
                If Not recIPSPort.EOF Then
                    recIPSPort.Edit()
                    ' Each field is written only when its value differs. Update still runs either
                    ' way.
                    If recIPSPort.Fields("[default_network_subnet_mask]").Value <> strDefSubnetMask Then
                        recIPSPort.Fields("[default_network_subnet_mask]").Value = strDefSubnetMask
                    End If
                    If recIPSPort.Fields("[default_ip_gateway_address]").Value <> strDefIPAddress Then
                        recIPSPort.Fields("[default_ip_gateway_address]").Value = strDefIPAddress
                    End If
                    recIPSPort.Update()
                End If
                recIPSPort.Close()
                recIPSPort = Nothing

                ' Check to see if we need to copy the in-access or in-call values
                If m_nTargetCPUType = 990 Then
                    ' Get the in access values
                    nListenPort = recIPPort.Fields("[listening_port]").Value
                    bSSHServer = recIPPort.Fields("[enable_ssh_server]").Value
                    nSSHListenPort = recIPPort.Fields("[ssh_server_port]").Value
                    bWebServer = recIPPort.Fields("[web_server]").Value
                    nWebListenPort = recIPPort.Fields("[web_listening_port]").Value
                    bDHCP = recIPPort.Fields("[ip_address_assignment_dhcp]").Value

                    ' Set the values to the right in-* table
                    strSQL = "SELECT * FROM IPSSettings WHERE IPSSettings.ips_setting_id = 1"
                    recIPSSettings = dbTgt.OpenRecordset(strSQL)
                    If Not recIPSSettings.EOF Then
                        recIPSSettings.Edit()
                        ' Check each of the values before setting to see if we have changed their value
                        If recIPSSettings.Fields("[ips_default_network_subnet_mask]").Value <> strDefSubnetMask Then
                            recIPSSettings.Fields("[ips_default_network_subnet_mask]").Value = strDefSubnetMask
                        End If
                        If recIPSSettings.Fields("[ips_default_ip_gateway_address]").Value <> strDefIPAddress Then
                            recIPSSettings.Fields("[ips_default_ip_gateway_address]").Value = strDefIPAddress
                        End If
                        If recIPSSettings.Fields("[ips_listening_port]").Value <> nListenPort Then
                            recIPSSettings.Fields("[ips_listening_port]").Value = nListenPort
                        End If
                        If recIPSSettings.Fields("[ips_enable_ssh_server]").Value <> bSSHServer Then
                            recIPSSettings.Fields("[ips_enable_ssh_server]").Value = bSSHServer
                        End If
                        If recIPSSettings.Fields("[ips_ssh_server_port]").Value <> nSSHListenPort Then
                            recIPSSettings.Fields("[ips_ssh_server_port]").Value = nSSHListenPort
                        End If
                        If recIPSSettings.Fields("[ips_web_server]").Value <> bWebServer Then
                            recIPSSettings.Fields("[ips_web_server]").Value = bWebServer
                        End If
                        If recIPSSettings.Fields("[ips_web_listening_port]").Value <> nWebListenPort Then
                            recIPSSettings.Fields("[ips_web_listening_port]").Value = nWebListenPort
                        End If
                        If recIPSSettings.Fields("[ips_ip_address_assignment_dhcp]").Value <> bDHCP Then
                            recIPSSettings.Fields("[ips_ip_address_assignment_dhcp]").Value = bDHCP
                        End If
                        recIPSSettings.Update()
                    End If
                    recIPSSettings.Close()
                    recIPSSettings = Nothing
                End If
            End If
            recIPPort.Close()
            recIPPort = Nothing
        End If

        frController.IncrementProgress()

HandleWay:
        ' With Resume Next here, cleanup goes on even if a Close fails. In the normal path each
        ' recordset was closed and set to Nothing, so these checks skip it.
        On Error Resume Next
        If Not recIPSSettings Is Nothing Then recIPSSettings.Close()
        If Not recIPSPort Is Nothing Then recIPSPort.Close()
        If Not recIPPort Is Nothing Then recIPPort.Close()
        Exit Sub

ErrorHandler:
        ' When the error is not retried, HandleWay closes whichever recordsets were opened before
        ' the failure.
        If HandleException("delta2416") Then Resume
        Resume HandleWay
    End Sub
End Class
