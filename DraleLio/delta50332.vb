Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta50332

'**********************************************************************
'* Purpose: This code promotes the 5.0.3.32 delta to the current
'*          assembly.
'**********************************************************************

    Public Function NumOperations() As Short
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to the number of delta methods
    ' inside of this class.
    '-----------------------------------------------------------------------------

        NumOperations = 1

    End Function
    
    Public Function PertainsToVersion() As String
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to which version this delta class
    ' should be applied.
    '-----------------------------------------------------------------------------
    
        PertainsToVersion = "5.0.3.32"

    End Function
    
    Public Function PertainsToMajorVersion() As Integer
    
        PertainsToMajorVersion = 5

    End Function
    
    Public Function PertainsToMinorVersion() As Integer
    
        PertainsToMinorVersion = 0

    End Function
    
    Public Function PertainsToDatabaseVersion() As Integer
    
        PertainsToDatabaseVersion = 3

    End Function
    
    Public Function PertainsToBuildID() As Integer
    
        PertainsToBuildID = 32

    End Function
    
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code block will upgrade our system from release 5.0.3.31 to
    '            5.0.3.32.  This was provided from the findings of the 5.1.0.2 GA candidate 
    '            build testing.
    '**********************************************************************
    
        On Error GoTo error_handler
        
        '----------------------------------------------------------------------------------------------
        'Purpose:     Set the IVR base configuration of every type 1315 device to a maximum of
        '             20 concurrent calls and enable it
        '----------------------------------------------------------------------------------------------
        Dim rsIVRBaseConfiguration As Dao.Recordset
        Dim rsDev As Dao.Recordset
        Dim lngID As Long
        Dim strList As String
        Dim strSQL As String
        
        ' Device ids come from the source database but the rows edited are in the target, so a
        ' device must have the same device_id in both.
        rsDev = dbSrc.OpenRecordset("SELECT * FROM [Devices] WHERE [device_type] = 1315")
        strList = ""
        Do While Not rsDev.EOF
            lngID = rsDev.Fields("device_id").Value
            If strList.Length = 0 Then
                ' The Long id is converted to text and later ids are appended with commas. For
                ' example, 12, 40 and 41 give "12,40,41".
                strList = lngID
            Else
                strList = strList & "," & lngID
            End If
            rsDev.MoveNext()
        Loop
        rsDev.Close()
        
        ' With no type 1315 devices the list stays empty and no query runs, which keeps an empty
        ' IN () out of the SQL.
        If strList.Length > 0 Then
            strSQL = "SELECT * FROM [IVRBaseConfiguration] WHERE [device_id] IN (" & strList & ")"
            rsIVRBaseConfiguration = dbTgt.OpenRecordset(strSQL)
            ' Every matching row is overwritten with 20 calls and enabled, whatever it held
            ' before. Devices without an IVRBaseConfiguration row are left alone.
            Do While Not rsIVRBaseConfiguration.EOF
                rsIVRBaseConfiguration.Edit()
                rsIVRBaseConfiguration.Fields("maximum_concurrent_calls").Value = 20
                rsIVRBaseConfiguration.Fields("enabled").Value = True
                rsIVRBaseConfiguration.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                rsIVRBaseConfiguration.MoveNext()
            Loop
            rsIVRBaseConfiguration.Close()
            rsIVRBaseConfiguration = Nothing
        End If
        Call frController.IncrementProgress()
                
    '**********************************************************************
    'Purpose: All done, just exit
    '**********************************************************************
    
    'Exit
safe_exit:
    
        Exit Sub

error_handler:
     'Interruption to program flow
    Dim strHandleException As String
    strHandleException = "delta50332"
    ' True from HandleException retries the failing statement. Otherwise the step ends at
    ' safe_exit.
    If HandleException(strHandleException) Then Resume
    If Not rsIVRBaseConfiguration Is Nothing Then rsIVRBaseConfiguration.Close()
    Resume safe_exit
        
    End Sub
    
End Class
