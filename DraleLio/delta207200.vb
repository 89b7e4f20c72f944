' When the source is major version 1, each IPConnections row gets an audio_stream_receive_port
' chosen by the slot of the board its device sits on. For every connection it scans all of
' PhysicalDevices to find the board_id, then all of Boards to find that board's slot_number, so
' the work grows with rows times table sizes. Other source versions leave the table unchanged but
' still count the single progress step.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta207200
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.0.7.200"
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
        Return 200
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        On Error GoTo Err_Handler

        Dim rsIP As Recordset
        Dim nDeviceID As Integer = 0
        ' Held as Byte, so a board_id or slot_number above 255 raises an overflow error that goes
        ' to Err_Handler.
        Dim nBoardID As Byte = 0
        Dim nSlot As Byte = 0
        Dim rsPD As Recordset
        Dim rsB As Recordset

        rsIP = dbTgt.OpenRecordset("IPConnections")
        If m_majorSrcVersion = 1 Then
            While Not rsIP.EOF
                rsIP.Edit()
                nDeviceID = rsIP.Fields("device_id").Value
                nBoardID = 0
                nSlot = 0
                ' find the BoardID of this PRI device
                rsPD = dbTgt.OpenRecordset("PhysicalDevices")
                ' A full scan per connection. With several matches, the last one wins. nBoardID and
                ' nSlot are reset per connection, so a device with no match uses board 0 and slot 0.
                While Not rsPD.EOF
                    rsPD.Edit()
                    If rsPD.Fields("device_id").Value = nDeviceID Then
                        nBoardID = rsPD.Fields("board_id").Value
                    End If
                    rsPD.MoveNext()
                End While
                rsPD.Close()
                ' get the slot of the board
                rsB = dbTgt.OpenRecordset("Boards")
                While Not rsB.EOF
                    rsB.Edit()
                    If rsB.Fields("board_id").Value = nBoardID Then
                        nSlot = rsB.Fields("slot_number").Value
                    End If
                    rsB.MoveNext()
                End While
                rsB.Close()
                ' Slot 7 gives 6004 and slot 9 gives 6604. Any other slot, including 0 for an
                ' unmatched device, leaves the port as it was, though the row is still updated.
                If nSlot = 7 Then
                    rsIP.Fields("audio_stream_receive_port").Value = 6004
                ElseIf nSlot = 9 Then
                    rsIP.Fields("audio_stream_receive_port").Value = 6604
                End If

                rsIP.Update(1, False)
                rsIP.MoveNext()
            End While
        End If
        rsIP.Close()
        frController.IncrementProgress()

Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta207200") Then
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
