' Raises MetaDatabase.phantom_devices to a minimum that depends on the target CPU type, and never
' lowers it. One progress step follows, whether or not a change was made.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta22117
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.2.1.17"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 1
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 17
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo Err_Handler

        Dim nPhDevs As Short

        Dim rsMD As Recordset

        ' Minimum Phantom timeslot
        If m_nTargetCPUType = 878 Then
            nPhDevs = 75                      'ECS_PHANTOM_BOARDS
        ElseIf m_nTargetCPUType = 879 Then
            nPhDevs = 175                     'LSM_PHANTOM_BOARDS
        Else
            nPhDevs = 250                     'CPC_PHANTOM_BOARDS
        End If

        rsMD = dbTgt.OpenRecordset("MetaDatabase")
        If Not rsMD.EOF Then
            ' Only the first row is compared, but the UPDATE has no WHERE clause and sets every
            ' row. An empty table leaves everything untouched.
            If (rsMD.Fields("phantom_devices").Value < nPhDevs) Then
                dbTgt.Execute("UPDATE [MetaDatabase] SET [phantom_devices] = " & CStr(nPhDevs))
            End If
        End If

        frController.IncrementProgress()


Err_Bail:
        Exit Sub

Err_Handler:
        If HandleException("delta22117") Then
            Resume
        Else
            Resume Err_Bail
        End If

    End Sub
End Class
