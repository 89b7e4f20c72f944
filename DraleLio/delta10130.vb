Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta10130

    Public Function NumOperations() As Short
        NumOperations = 3
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.0.1.30"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 1
    End Function
    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 1
    End Function
    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 30
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Add T1 and BRI boards to ip channel allocations table

        On Error GoTo ErrorHandler

        Dim sqlStmt As String
        Dim rs As Recordset

        Dim nRecordCount As Short
        Dim nNetworking As Short
        Dim nEndpoint As Short

        ' The channel counts depend on m_nTargetCPUType. Any value other than 878 or 879 leaves
        ' both counts at 0, so the added row would hold zeros.
        If m_nTargetCPUType = 878 Then
            nNetworking = 3
            nEndpoint = 29

        ElseIf m_nTargetCPUType = 879 Then
            nNetworking = 6
            nEndpoint = 114

        End If

        rs = dbTgt.OpenRecordset("IPChannelAllocations")
        nRecordCount = rs.RecordCount

        ' A row is added only when the table is empty, so running the delta again does not add a
        ' second row with allocation id 1.
        If nRecordCount = 0 Then

            rs.AddNew()
            rs.Fields("ip_channel_allocation_id").Value = 1
            rs.Fields("ip_networking_channels").Value = nNetworking
            rs.Fields("ip_endpoint_channels").Value = nEndpoint
            rs.Fields("ip_fax_channels").Value = 0
            rs.Update()

        End If

        rs.Close()

        frController.IncrementProgress()

        ' Set the CpcIPPorts default gateway to 192.168.200.001

        rs = dbTgt.OpenRecordset("CpcIPPorts")

        While Not rs.EOF

            rs.Edit()

            If rs.Fields("default_ip_gateway_address").Value = "192.168.000.001" Then

                rs.Fields("default_ip_gateway_address").Value = "192.168.200.001"

            End If

            rs.Update()

            rs.MoveNext()

        End While

        rs.Close()

        frController.IncrementProgress()

        ' Update the metadatabase with the number of BRI and T1 boards present in the system...

        sqlStmt = "UPDATE [MetaDatabase] SET [bri_boards] = 3"
        ' There is no WHERE clause, so every MetaDatabase row gets 3. These statements run through
        ' m_dbTarget, not the dbTgt argument.
        m_dbTarget.Execute(sqlStmt)

        sqlStmt = "UPDATE [MetaDatabase] SET [t1_boards] = 3"
        m_dbTarget.Execute(sqlStmt)
        
        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta10130"

        ' When HandleException returns True, Resume runs the failing statement again. Otherwise
        ' the remaining steps and their progress increments are skipped.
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
