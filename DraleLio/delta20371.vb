Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta20371
    ''' <summary>
    ''' Must equal the number of IncrementProgress calls in ApplyTo. Here that is one, made whether
    ''' or not the copy runs.
    ''' </summary>
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.0.3.71"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 3
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 71
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        ' When HandleException returns True, Resume re-executes the failing statement. Otherwise
        ' the code jumps to Err_Bail, which skips the progress increment.
        On Error GoTo Err_Handler

        Dim rsT As Recordset
        Dim rsS As Recordset

        ' Every value is held as a String, even those with b or n prefixes, so values move through
        ' as text. A Null field fails the conversion to String and ends up in Err_Handler.
        Dim szCurrIP As String = ""
        Dim szServerIP As String = ""
        Dim szCurrSubnet As String = ""
        Dim szDefSubnet As String = ""
        Dim szDefGateway As String = ""
        Dim szCurrWINS As String = ""
        Dim szDefWINS As String = ""
        Dim bUseDHCP As String = ""
        Dim szHostname As String = ""
        Dim nIPPort As String = ""
        Dim nSSHEnable As String = ""
        Dim nSSHPort As String = ""
        Dim nWebPort As String = ""
        Dim szWebSrv As String = ""
        Dim szTFTPPath As String = ""
        Dim szTFTPAddr As String = ""
        Dim nTFTPPort As String = ""
        Dim szWebSSHPswd As String = ""
        Dim szWebTheme As String = ""

        ' m_majorSrcVersion, m_minorSrcVersion and m_dbSrcVersion are shared state set outside
        ' this class. For example, a 2.0 source with database version 3 skips the copy but still
        ' counts its progress step.
        If m_majorSrcVersion = 2 And _
           m_minorSrcVersion = 0 And _
           m_dbSrcVersion = 2 Then

            ' do minimum migration of new IPSSettings
            rsS = dbSrc.OpenRecordset("IPSSettings")
            ' Each row overwrites the locals, so with several source rows the last row's values
            ' are the ones copied. An empty source table leaves every value as "".
            While Not rsS.EOF
                rsS.Edit()
                szCurrIP = rsS.Fields("current_ip_address").Value
                szServerIP = rsS.Fields("static_default_ip_address").Value
                szCurrSubnet = rsS.Fields("current_network_subnet_mask").Value
                szDefSubnet = rsS.Fields("default_network_subnet_mask").Value
                szDefGateway = rsS.Fields("default_ip_gateway_address").Value
                szCurrWINS = rsS.Fields("current_wins_dns_ip_address").Value
                szDefWINS = rsS.Fields("wins_dns_ip_address").Value
                szHostname = rsS.Fields("hostname").Value
                bUseDHCP = rsS.Fields("ip_address_assignment_dhcp").Value
                nIPPort = rsS.Fields("listening_port").Value
                nSSHEnable = rsS.Fields("enable_ssh_server").Value
                nSSHPort = rsS.Fields("ssh_server_port").Value
                nWebPort = rsS.Fields("web_listening_port").Value
                szWebSrv = rsS.Fields("web_server").Value
                szTFTPPath = rsS.Fields("tftp_pathname").Value
                szTFTPAddr = rsS.Fields("tftp_address").Value
                nTFTPPort = rsS.Fields("tftp_port").Value
                szWebSSHPswd = rsS.Fields("web_ssh_password").Value
                szWebTheme = rsS.Fields("web_theme").Value
                rsS.MoveNext()
            End While
            rsS.Close()

            ' Every target row receives the same captured values. If the source table was empty,
            ' all of these columns are set to empty strings.
            rsT = dbTgt.OpenRecordset("IPSSettings")
            While Not rsT.EOF
                rsT.Edit()
                rsT.Fields("ips_current_ip_address").Value = szCurrIP
                rsT.Fields("ips_static_default_ip_address").Value = szServerIP
                rsT.Fields("ips_current_network_subnet_mask").Value = szCurrSubnet
                rsT.Fields("ips_default_network_subnet_mask").Value = szDefSubnet
                rsT.Fields("ips_default_ip_gateway_address").Value = szDefGateway
                rsT.Fields("ips_current_wins_dns_ip_address").Value = szCurrWINS
                rsT.Fields("ips_wins_dns_ip_address").Value = szDefWINS
                rsT.Fields("ips_hostname").Value = szHostname
                rsT.Fields("ips_ip_address_assignment_dhcp").Value = bUseDHCP
                rsT.Fields("ips_listening_port").Value = nIPPort
                rsT.Fields("ips_enable_ssh_server").Value = nSSHEnable
                rsT.Fields("ips_ssh_server_port").Value = nSSHPort
                rsT.Fields("ips_web_listening_port").Value = nWebPort
                rsT.Fields("ips_web_server").Value = szWebSrv
                rsT.Fields("ips_tftp_pathname").Value = szTFTPPath
                rsT.Fields("ips_tftp_address").Value = szTFTPAddr
                rsT.Fields("ips_tftp_port").Value = nTFTPPort
                rsT.Fields("ips_web_ssh_password").Value = szWebSSHPswd
                rsT.Fields("ips_web_theme").Value = szWebTheme
                ' Commits the pending Edit; 1 is DAO's regular update type. Without this call the
                ' assignments above are discarded when the cursor moves.
                rsT.Update(1, False)
                rsT.MoveNext()
            End While
            rsT.Close()
        End If

        frController.IncrementProgress()
Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta20371") Then
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
