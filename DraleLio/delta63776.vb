' Upgrade step for 6.3.7.76. Only when Range63776 is 1, it changes
' afc_camped_on_to_this_dev_type_id from 3 to 2 on Stations rows whose device_id appears in
' QueryStationsSIPAll. It reads the matching rows through a recordset on dbTgt and runs one UPDATE
' per qualifying device against modGlobal.m_dbTarget. It then reports one progress unit.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta63776

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.3.7.76"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 3
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 7
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 76
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)


        On Error GoTo Proc_Err

        Dim lngDevType As Integer
        Dim lngDevID As Integer
        Dim dbSQL As String
        ' Starting at Nothing lets Proc_Exit tell whether a recordset is still open.
        Dim dbRs As Recordset = Nothing

        If Range63776 = 1 Then
            'update device_stations for anything camped on AFC landline to GSM landline
            dbSQL = "SELECT Stations.device_id, Stations.afc_camped_on_to_this_dev_type_id FROM Stations, QueryStationsSIPAll WHERE Stations.device_id = QueryStationsSIPAll.device_id"
            dbRs = dbTgt.OpenRecordset(dbSQL)
            Do While Not dbRs.EOF
                lngDevType = dbRs.Fields("afc_camped_on_to_this_dev_type_id").Value
                lngDevID = dbRs.Fields("device_id").Value
                If lngDevType = 3 Then
                    ' The id is read as an Integer, so the text is a plain number, as in WHERE
                    ' [device_id] = 42.
                    dbSQL = "UPDATE [Stations] set [afc_camped_on_to_this_dev_type_id] = 2 WHERE [device_id] = " & lngDevID.ToString
                    modGlobal.m_dbTarget.Execute(dbSQL)
                End If
                dbRs.MoveNext()
            Loop
            dbRs.Close()
            ' Clearing the reference after Close keeps Proc_Exit from closing the recordset a
            ' second time.
            dbRs = Nothing
        End If

        frController.IncrementProgress()

Proc_Exit:
        ' Proc_Exit is reached after success and after an error that is not retried, so a
        ' recordset left open in the middle of the loop is closed here.
        If Not dbRs Is Nothing Then
            dbRs.Close()
            dbRs = Nothing
        End If
        Exit Sub

Proc_Err:
        If HandleException("delta63776") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
