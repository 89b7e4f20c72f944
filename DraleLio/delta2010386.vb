' Raises ip_voice_channels in each MetaDatabase row of the target to a floor chosen by the target
' CPU type; values already at or above the floor are kept. One IncrementProgress call follows,
' matching NumOperations returning 1.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta2010386

    Public Function NumOperations() As Short
        NumOperations = 1

    End Function

    Public Function PertainsToVersion() As String

        PertainsToVersion = "2.0.10.386"

    End Function

    Public Function PertainsToMajorVersion() As Integer

        PertainsToMajorVersion = 2

    End Function

    Public Function PertainsToMinorVersion() As Integer

        PertainsToMinorVersion = 0

    End Function

    Public Function PertainsToDatabaseVersion() As Integer

        PertainsToDatabaseVersion = 10

    End Function

    Public Function PertainsToBuildID() As Integer

        PertainsToBuildID = 386

    End Function

    '-----------------------------------------------------------------------------------------------------------
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo errHandler
        Dim rst As Recordset
        Dim nValue As Short

        ' Set minimum channel count for the LSGS
        If m_nTargetCPUType = 878 Then
            nValue = 75
        ElseIf m_nTargetCPUType = 879 Then
            nValue = 175
        ElseIf m_nTargetCPUType = 990 Then
            nValue = 250
        End If

        rst = dbTgt.OpenRecordset("MetaDatabase")

        'There should only be one row
        With rst
            Do While Not .EOF
                .Edit()
                ' For example, with type 879 a row holding 120 becomes 175, while 200 stays.
                If .Fields("ip_voice_channels").Value < nValue Then .Fields("ip_voice_channels").Value = nValue
                .Update()
                .MoveNext()
            Loop

            .Close()
        End With

        frController.IncrementProgress()

exitHere:
        Exit Sub

errHandler:
        ' True from HandleException retries the failing line; otherwise the sub exits.
        If HandleException("delta2010386") = True Then Resume
        Resume exitHere

    End Sub

End Class
