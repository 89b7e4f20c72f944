' Upgrade step for 6.1.2.9. Only when Range6129 is 1, it rewrites service_type_id from 10 to 0 in
' every row of LoopStarts and then of MGCPGateways in dbTgt. Both recordsets are opened up front.
' LoopStarts is walked to the end and closed before the MGCPGateways walk starts. One progress
' unit is reported whether or not the branch ran.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta6129

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.1.2.9"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 1
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 2
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 9
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim rstTarget As Recordset
        Dim rstGateways As Recordset
        Dim lngTypeID As Integer
        Dim dbSql As String
        Dim dbSql2 As String

        If Range6129 = 1 Then
            'special case
            'update type of gateways for loopstart (10) to 0
            dbSql = "SELECT LoopStarts.service_type_id FROM LoopStarts"
            rstTarget = dbTgt.OpenRecordset(dbSql)

            dbSql2 = "SELECT MGCPGateways.service_type_id FROM MGCPGateways"
            rstGateways = dbTgt.OpenRecordset(dbSql2)

            ' Every row is edited and updated, including rows whose id is not 10; those are
            ' written back unchanged.
            Do While Not rstTarget.EOF

                'proceed
                rstTarget.Edit()
                lngTypeID = rstTarget.Fields("service_type_id").Value
                ' Example: ids 10, 3 and 0 become 0, 3 and 0.
                If lngTypeID = 10 Then
                    rstTarget.Fields("service_type_id").Value = 0
                End If
                rstTarget.Update()
                rstTarget.MoveNext()

            Loop
            rstTarget.Close()

            'Update Gateways table
            Do While Not rstGateways.EOF
                'proceed
                rstGateways.Edit()
                lngTypeID = rstGateways.Fields("service_type_id").Value
                If lngTypeID = 10 Then
                    rstGateways.Fields("service_type_id").Value = 0
                End If
                rstGateways.Update()
                rstGateways.MoveNext()
            Loop
            rstGateways.Close()
        End If

        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        ' When HandleException returns True, Resume runs the failed statement again. Otherwise the
        ' step ends through Proc_Exit.
        If HandleException("delta6129") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
