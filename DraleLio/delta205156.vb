Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' One operation, the fax channel cap.
''' </summary>
Friend Class delta205156
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.0.5.156"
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
        Return 156
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo Err_Handler

        Dim rsT As Recordset

        ' 5 channels have been allocated in Ver 1.x for IP fax which are deprecated.
        ' The change is limited to maximum of 6 channels only if the allocated numbers 
        ' of IP Fax channels are more than six from data base earlier versions of R2.
        rsT = dbTgt.OpenRecordset("IPChannelAllocations")
        While Not (rsT.EOF)
            rsT.Edit()
            ' Cap of 6, so 8 becomes 6 and 6 or fewer stay. Every row is rewritten, so rerunning
            ' gives the same result.
            If rsT.Fields("ip_fax_channels").Value > 6 Then
                rsT.Fields("ip_fax_channels").Value = 6
            End If
            rsT.Update(1, False)
            rsT.MoveNext()
        End While
        rsT.Close()
        frController.IncrementProgress()

Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta205156") Then
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
