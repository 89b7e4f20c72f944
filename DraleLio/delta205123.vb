' Makes two target-only corrections, each followed by one progress step, for the two operations
' declared. First, when the source is major version 1, it zeroes basic_voicemail_ports in every
' IPChannelAllocations row. Second, for every device of type 802, 780 or 781, it resets
' remote_server_nat_type 2 to 0 in that device's IPDevices row. The second part queries through
' m_dbTarget rather than the dbTgt argument.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta205123
    Public Function NumOperations() As Short
        Return 2
    End Function
    Public Function PertainsToVersion() As String
        Return "2.0.5.123"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 5
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 123
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo Err_Handler

        Dim rsT As Recordset

        ' for software version 1.x the widget migration may have populate
        ' the basic_voicemail_ports which are obsolete.  Set them to zero.
        rsT = dbTgt.OpenRecordset("IPChannelAllocations")
        ' The recordset is opened and closed, and progress counted, even when the source is not
        ' 1.x.
        If m_majorSrcVersion = 1 Then
            While Not (rsT.EOF)
                rsT.Edit()
                rsT.Fields("basic_voicemail_ports").Value = 0
                rsT.Update(1, False)
                rsT.MoveNext()
            End While
        End If
        rsT.Close()
        frController.IncrementProgress()
        rsT = Nothing

        ' Set remote server NAT type to 'Not Used' if they want the Server IP to be their Hostname
        Dim sq As String
        Dim nDeviceID As Integer
        Dim rsIPDev As Recordset

        ' The descending order only fixes the visit order. Each device is handled on its own.
        sq = "SELECT * FROM [Devices] WHERE [device_type] In (802,780,781) ORDER BY [extension] DESC"
        rsT = m_dbTarget.OpenRecordset(sq)
        While Not rsT.EOF
            nDeviceID = rsT.Fields("device_id").Value
            ' Str puts a leading space before non-negative numbers (Str(15) gives " 15"), which
            ' the SQL tolerates.
            sq = "SELECT * FROM [IPDevices] WHERE [device_id] = " & Str(nDeviceID)
            rsIPDev = m_dbTarget.OpenRecordset(sq)
            ' Devices without an IPDevices row are skipped. With several matching rows, only the
            ' first is checked.
            If Not rsIPDev.EOF Then
                If rsIPDev.Fields("remote_server_nat_type").Value = 2 Then
                    rsIPDev.Edit()
                    rsIPDev.Fields("remote_server_nat_type").Value = 0
                    rsIPDev.Update(1, False)
                End If
            End If
            rsIPDev.Close()
            rsT.MoveNext()
        End While
        rsT.Close()
        frController.IncrementProgress()

Err_Bail:
        Exit Sub

Err_Handler:
        If HandleException("delta205123") Then
            Resume
        Else
            Resume Err_Bail
        End If

    End Sub
End Class
