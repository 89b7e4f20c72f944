Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta11296

    Public Function NumOperations() As Short
        NumOperations = 4
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.1.2.96"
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
        PertainsToBuildID = 96
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Board positions now done independently by the firmware and GUI.  So reset all the ids
        ' to match the slot numbers.  This will be how all new datbases export.  W/o error these
        ' values will never get out of sync.  Database 40361 had 4 and 5 swapped and 40237 had 4 and 5 swapped
        ' and also 10 and 11 swapped.  This fixes those vers 1.1.2.87 and 1.1.2.96 examples

        ' This occurs only for US and Canada since Boards were in order otherwise on version 1.1.2.96.

        ' Also set all keysets to not do call data logging b/c it isn't used. Set them to False so that
        ' all new programs force them to be turned on if needed.

        'Resets the FlashDatabaseSave values b/c the old default of 2 AM was set by DST law and that is no longer the case.

        ' Increases the disconnect wait timer to 30, which is the new minimum.

        On Error GoTo ErrorHandler

        Dim rs As Recordset
        Dim sqlStmt As String

        ' DMA Quirk - early reports of 1.1.2.96 BRI migrations showed all boards out of order
        ' with respect to slot number.  But PRI migrations didn't have the same condition but
        ' had the boards in teh same order as 1.1.3.x.  So as helpful DMA-LITE user, I'm 
        ' limiting this board reset to US and Can

        If (m_nCountry = 1) Or (m_nCountry = 8) Then


            rs = dbTgt.OpenRecordset("Boards")
            While Not rs.EOF

                rs.Edit()

                ' Each of board ids 4, 5, 10 and 11 is given the slot number equal to its id.
                ' Boards with other ids keep their slot.
                If rs.Fields("board_id").Value = "4" Then
                    If rs.Fields("slot_number").Value <> "4" Then
                        rs.Fields("slot_number").Value = "4"
                    End If
                End If

                If rs.Fields("board_id").Value = "5" Then
                    If rs.Fields("slot_number").Value <> "5" Then
                        rs.Fields("slot_number").Value = "5"
                    End If
                End If

                If rs.Fields("board_id").Value = "10" Then
                    If rs.Fields("slot_number").Value <> "10" Then
                        rs.Fields("slot_number").Value = "10"
                    End If
                End If

                If rs.Fields("board_id").Value = "11" Then
                    If rs.Fields("slot_number").Value <> "11" Then
                        rs.Fields("slot_number").Value = "11"
                    End If
                End If

                rs.Update()

                rs.MoveNext()

            End While
            rs.Close()

        End If

        frController.IncrementProgress()

        ' Every keyset ends with logging set to "False", whatever it held before.
        rs = dbTgt.OpenRecordset("Keysets")
        While Not rs.EOF

            rs.Edit()

            If rs.Fields("call_data_logs_enabled").Value = "True" Then
                rs.Fields("call_data_logs_enabled").Value = "False"
            End If

            rs.Update()

            rs.MoveNext()

        End While

        rs.Close()

        frController.IncrementProgress()

        Dim rs2 As Recordset
        rs = dbTgt.OpenRecordset("DelayedMajor")
        ' Only the first row of each table is read. rs2 is opened only when default_time is
        ' "00:01", and the save time moves to 23:00 only from "02:00" or "01:50".
        If rs.Fields("default_time").Value = "00:01" Then
            rs2 = dbTgt.OpenRecordset("FlashDatabaseSave")
            rs2.Edit()
            If rs2.Fields("flash_save_time").Value = "02:00" Or rs2.Fields("flash_save_time").Value = "01:50" Then
                rs2.Fields("flash_save_time").Value = "23:00"
                rs2.Update()
            End If
            rs2.Close()

        End If

        rs.Close()
        frController.IncrementProgress()

        rs = dbTgt.OpenRecordset("TimersAndLimits")
        ' This is a numeric comparison on the first row only. Example: 10 becomes 30, while 45
        ' stays 45.
        If rs.Fields("isdn_disconnect_wait_timer").Value < 30 Then
            rs.Edit()
            rs.Fields("isdn_disconnect_wait_timer").Value = 30
            rs.Update()
        End If
        rs.Close()

        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta11296"

        ' True retries the failing statement. False jumps to EndRoutine, skipping the remaining
        ' operations.
        If (HandleException(strProcName)) Then
            ' Debug mode
            Resume
        Else
            ' Release mode
            Resume EndRoutine
        End If

EndRoutine:
        On Error Resume Next
        If rs IsNot Nothing Then rs.Close()
        If rs2 IsNot Nothing Then rs2.Close()

    End Sub

End Class
