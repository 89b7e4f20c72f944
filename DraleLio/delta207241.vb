' Overwrites three LSGS caller-ID and ring timers with fixed values on every TimersAndLimits row
' of the target, regardless of source version or the previous values. One progress step follows,
' even when the table is empty.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta207241
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.0.7.241"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 7
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 241
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Err_Handler

        Dim rsT As Recordset

        rsT = dbTgt.OpenRecordset("TimersAndLimits")

        While Not rsT.EOF
            rsT.Edit()
            ' The values are given as strings and written unconditionally, so any earlier
            ' customization of these three timers is replaced.
            rsT.Fields("lsgs_caller_id_relay_hold_timer").Value = "3747"
            rsT.Fields("lsgs_caller_id_ring_idle_timer").Value = "0"
            rsT.Fields("lsgs_trunk_ring_detection_timer").Value = "4"
            rsT.Update(1, False)

            rsT.MoveNext()
        End While
        rsT.Close()

        frController.IncrementProgress()

Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta207241") Then
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
