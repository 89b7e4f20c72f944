' Resets remote_server_nat_type from 2 to 0 on the IP device records tied to devices of types 802,
' 780 and 781. Device rows are read from the target through a SQL query sorted by extension in
' descending order. For each device, a second query fetches the matching IPDevices rows, and only
' the first match is checked. Both queries run against m_dbTarget, a field held outside this
' class, rather than the dbTgt parameter.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta126147

    Public Function NumOperations() As Short
        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.6.147"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 6

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 147

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim szSelectString As String
        Dim nDeviceID As Integer
        Dim rstDevice, rstIPDevice As Recordset

        ' Some devices were not being included into the system properly.  This resulted
        ' in unusual system startup errors after running the data migrator.  This delta
        ' resets the NAT type that was set incorrectly on these devices.
        szSelectString = "SELECT * FROM [Devices] " & "WHERE [device_type] " & "In (" & "802,780,781) " & "ORDER BY [extension] DESC"

        rstDevice = m_dbTarget.OpenRecordset(szSelectString)

        Do While Not rstDevice.EOF
            nDeviceID = rstDevice.Fields("device_id").Value

            ' Str adds a leading space for non-negative numbers, so a device_id of 42 yields "= "
            ' followed by " 42". The SQL still reads this as the number 42.
            szSelectString = "SELECT * FROM [IPDevices] " & "WHERE [device_id] = " & Str(nDeviceID)
            rstIPDevice = m_dbTarget.OpenRecordset(szSelectString)

            If Not rstIPDevice.EOF Then

                If rstIPDevice.Fields("remote_server_nat_type").Value = 2 Then
                    rstIPDevice.Edit()
                    rstIPDevice.Fields("remote_server_nat_type").Value = 0
                    rstIPDevice.Update()
                End If

            End If

            ' Each per-device recordset is closed inside the loop, so only one is open at a time.
            rstIPDevice.Close()

            rstDevice.MoveNext()
        Loop

        rstDevice.Close()

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        If HandleException("delta126147") = True Then Resume
        Resume exitHere

    End Sub

End Class
