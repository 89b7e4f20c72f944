Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta112113

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.1.2.113"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 1
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 2
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 113
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Removed the vm_port_delay from the firmware.  Default in 1.1.2.113 was 30.
        ' This is a change in behaviour.  We want transferred systems to reflect user
        ' configuration, not default system export changes.  So clients who upgraded
        ' to 1.1.2.113 or newer will see a change to their configuration where the delay
        ' goes from 0 to 1 sec.  We are changing that value to zero as the migration
        ' completes.

        On Error GoTo ErrorHandler

        Dim rs As Recordset

        rs = dbTgt.OpenRecordset("TimersAndLimits")

        ' Only the first TimersAndLimits row is read, and the value is compared as the text "30".
        ' An empty table makes this read raise an error, which goes to the handler.
        If rs.Fields("vm_port_delay").Value = "30" Then

            rs.Edit()
            rs.Fields("vm_port_delay").Value = "0"
            rs.Update()

        End If

        rs.Close()

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta112113"

        If (HandleException(strProcName)) Then
            ' Debug mode
            Resume
        Else
            ' Release mode
            Resume EndRoutine
        End If

EndRoutine:

    End Sub

End Class
