''' <summary>
''' Upgrade step for database version 3, build 18, applied in two stages, each followed by one
''' progress increment. ApplyTo first sets the web theme on the first CpcIPPorts row and the first
''' IPSSettings row to 0 unless it is already 0, 3 or 4. It then checks feature code 143. If the
''' code exists, the device it points to gets extension PP067, or the value from GetNextPExtension
''' when PP067 is already in use. If it does not exist, a PP067 feature code is added through the
''' controller form.
''' </summary>
Class delta32317

    Public Function NumOperations() As Short
        Return 2
    End Function
    Public Function PertainsToVersion() As String

        Return "3.2.3.18"

    End Function
    Public Function PertainsToMajorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToMinorVersion() As Integer

        Return 2

    End Function
    Public Function PertainsToDatabaseVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToBuildID() As Integer

        Return 18

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        'DB version 3
        'There is a strong end-user usability need to disable web access on the phone system once data is imported.
        'The web theme values that are kept are as follows:
        '0 -- None
        '3 -- Standard
        '4 -- Standard - Spanish
        '<all other values> -- set to 0 (None)
        On Error GoTo HandleException
        Dim _nWebTheme As Short
        Dim sSql As String
        Dim rsCPCIPPorts As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsIPSSettings As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nIPSWebTheme As Short
        Dim nPPDeviceID As Integer
        Dim sPPExt As String
        Dim rsDevices As Microsoft.Office.Interop.Access.Dao.Recordset

        'disable web access logic starts
        sSql = "SELECT * FROM CpcIPPorts"
        rsCPCIPPorts = dbTgt.OpenRecordset(sSql)
        ' Only the first row is checked, and an empty table is left untouched.
        If rsCPCIPPorts.EOF = False Then
            _nWebTheme = CType(rsCPCIPPorts.Fields("web_theme").Value, Short)
            ' And evaluates all three comparisons, and the row changes only when none of them
            ' matches; for example a stored 2 becomes 0 while 4 is kept.
            If ((_nWebTheme <> 0) And (_nWebTheme <> 3) And (_nWebTheme <> 4)) Then
                rsCPCIPPorts.Edit()
                rsCPCIPPorts.Fields("web_theme").Value = 0
                rsCPCIPPorts.Update()
            End If
        End If
        rsCPCIPPorts.Close()
        rsCPCIPPorts = Nothing

        sSql = "SELECT * FROM IPSSettings"
        rsIPSSettings = dbTgt.OpenRecordset(sSql)
        If rsIPSSettings.EOF = False Then
            nIPSWebTheme = CType(rsIPSSettings.Fields("ips_web_theme").Value, Short)
            If ((nIPSWebTheme <> 0) And (nIPSWebTheme <> 3) And (nIPSWebTheme <> 4)) Then
                rsIPSSettings.Edit()
                rsIPSSettings.Fields("ips_web_theme").Value = 0
                rsIPSSettings.Update()
            End If
        End If
        rsIPSSettings.Close()
        rsIPSSettings = Nothing
        'disable web access logic ends

        'Increment the Progress
        frController.IncrementProgress()

        'pp logic starts
        sSql = "SELECT * FROM [FeatureCodes] WHERE [logical_number_id] = 143"
        ' The feature code and device queries use m_dbTarget, not the dbTgt parameter.
        rsDevices = m_dbTarget.OpenRecordset(sSql)
        If rsDevices.EOF = False Then
            nPPDeviceID = CType(rsDevices.Fields("device_id").Value, Integer)
            rsDevices.Close()
            rsDevices = Nothing
            ' The check covers every device, including the one about to be renamed.
            sSql = "SELECT * FROM [Devices] WHERE [extension] = " & Chr(34) & "PP067" & Chr(34)
            rsDevices = m_dbTarget.OpenRecordset(sSql)
            If rsDevices.EOF = False Then
                sPPExt = GetNextPExtension(m_dbTarget)
            Else
                sPPExt = "PP067"
            End If
            rsDevices.Close()
            rsDevices = Nothing
            ' The device that feature code 143 points to is renamed; if no device row has that id,
            ' nothing changes.
            sSql = "SELECT * FROM [Devices] WHERE [device_id] = " & nPPDeviceID
            rsDevices = m_dbTarget.OpenRecordset(sSql)
            If rsDevices.EOF = False Then
                rsDevices.Edit()
                rsDevices.Fields("extension").Value = sPPExt
                rsDevices.Update()
            End If
            rsDevices.Close()
            rsDevices = Nothing
        Else
            'add to feature code
            frController.AddFeatureCode("PP067", 143, False, True, False)
        End If
        'pp logic ends
        'Increment the Progress
        frController.IncrementProgress()

ExitSub:
        Exit Sub

HandleException:
        ' A True result from HandleException runs the failing statement again; otherwise the
        ' method exits and later steps are skipped.
        If HandleException("delta32317") Then Resume
        Resume ExitSub

    End Sub
End Class
