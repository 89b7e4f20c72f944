' Cleans up the target database in two stages. First, DNS entries in CpcIPPorts that still hold a
' fixed development value are reset to 0.0.0.0. Then every MetaDatabase row has ip_voice_channels
' set from the target CPU type. Each stage ends with one IncrementProgress call, matching
' NumOperations returning 2.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta12358

    Public Function NumOperations() As Short
        NumOperations = 2

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "1.2.3.58"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 1

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 2

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 3

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 58

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo errHandler
        Dim rst As Recordset
        Dim szBadValue As String
        Dim nNumChannels As Short

        ' This routine removes the default DNS values from the previous
        ' database version.  For lack of a better place, I put the DNS values
        ' in the CPC because all CPC's must be on the same network.
        rst = dbTgt.OpenRecordset("CpcIPPorts")
        szBadValue = "192.168.200.201"  'Bad values from CPU Dev.

        With rst

            Do While Not .EOF
                .Edit()
                ' StrComp with CompareMethod.Text ignores case. The primary and secondary entries
                ' are tested separately, so a row may have one, both or neither reset.
                If StrComp(.Fields("primary_dns_ip_address").Value, szBadValue, CompareMethod.Text) = 0 Then .Fields("primary_dns_ip_address").Value = "0.0.0.0"
                If StrComp(.Fields("secondary_dns_ip_address").Value, szBadValue, CompareMethod.Text) = 0 Then .Fields("secondary_dns_ip_address").Value = "0.0.0.0"
                .Update()
                .MoveNext()
            Loop

            .Close()

        End With

        frController.IncrementProgress()

        ' Type 878 gives 32 channels and 879 gives 120. Any other type leaves nNumChannels at its
        ' default of 0, which is then written to every row.
        If m_nTargetCPUType = 878 Then
            nNumChannels = 32
        ElseIf m_nTargetCPUType = 879 Then
            nNumChannels = 120
        End If

        rst = dbTgt.OpenRecordset("MetaDatabase")
        With rst

            Do While Not .EOF
                .Edit()
                .Fields("ip_voice_channels").Value = nNumChannels
                .Update()
                .MoveNext()
            Loop

            .Close()

        End With

        frController.IncrementProgress()
exitHere:
        Exit Sub

errHandler:
        ' A True result from HandleException retries the failed statement with Resume; otherwise
        ' the sub exits.
        If HandleException("delta12358") = True Then Resume
        Resume exitHere

    End Sub

End Class
