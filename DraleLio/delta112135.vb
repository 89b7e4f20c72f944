Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta112135

    Public Function NumOperations() As Short
        NumOperations = 5
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "1.1.2.135"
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
        PertainsToBuildID = 135
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

        ' Set board types 880 and 881 to be the new "wild bonus2" board
        ' plus moves whatever board is in slot 10 and slot 11 into the
        ' new positions
        ' If the board order is not 4 first, board 880 is still moved to
        ' slot 4 and board 881 is moved to slot 5.

        On Error GoTo ErrorHandler

        Dim rs As Recordset
        Dim sqlStmt As String
        Dim nRecordCount As Short
        ' Set whenever the second Boards pass rewrites a row. It decides whether PhysicalDevices
        ' are renumbered.
        Dim bModifyBoards As Boolean
        bModifyBoards = False
        ' nSlot10Type and nSlot11Type hold the type_id found in slots 10 and 11. If
        ' either slot is absent, the value stays 0.
        Dim nSlot10Type As Short
        Dim nSlot11Type As Short

        ' Record whether slot 4 first held type 880 and slot 5 held 881. The second pass needs
        ' these after those rows may already have changed.
        Dim bSlot4Was880 As Boolean
        Dim bSlot5Was881 As Boolean
        Dim nDefaultBalance As Short

        Dim bWas880 As Boolean
        bWas880 = False
        Dim bWas881 As Boolean
        bWas881 = False
        Dim b880 As Boolean
        Dim b881 As Boolean

        bSlot4Was880 = False
        bSlot5Was881 = False

        ' Record the board type found in position 10 and 11 in case the board order
        ' is not the default order.
        rs = dbTgt.OpenRecordset("Boards")
        ' This pass must finish first, because the second pass overwrites the types in slots 4, 5,
        ' 10 and 11 in whatever order the rows arrive.
        While Not rs.EOF

            rs.Edit()

            If rs.Fields("slot_number").Value = "10" Then
                nSlot10Type = rs.Fields("type_id").Value
            End If

            If rs.Fields("slot_number").Value = "4" And rs.Fields("type_id").Value = "880" Then
                bSlot4Was880 = True
            End If

            If rs.Fields("slot_number").Value = "5" And rs.Fields("type_id").Value = "881" Then
                bSlot5Was881 = True
            End If

            If rs.Fields("slot_number").Value = "11" Then
                nSlot11Type = rs.Fields("type_id").Value
            End If
            rs.Update()
            rs.MoveNext()

        End While
        rs.Close()

        rs = Nothing

        rs = dbTgt.OpenRecordset("Boards")
        While Not rs.EOF

            rs.Edit()

            ' Check for default order which puts 880 and 881 in slots 4 and 5
            If rs.Fields("slot_number").Value = "4" And rs.Fields("type_id").Value = "880" Then
                ' Example: slot 4 holds 880 and slot 10 holds 500. Slot 4 becomes type 500 here
                ' and the slot 10 row below becomes 880, swapping the two. With no slot 10 row,
                ' slot 4 gets type 0.
                rs.Fields("type_id").Value = nSlot10Type
                rs.Fields("board_id").Value = "4"
                bModifyBoards = True
            End If


            If rs.Fields("slot_number").Value = "5" And rs.Fields("type_id").Value = "881" Then
                rs.Fields("type_id").Value = nSlot11Type
                rs.Fields("board_id").Value = "5"
                bModifyBoards = True
            End If

            ' Check if some other sequence exists so we modify the board ids for them
            If rs.Fields("slot_number").Value = "10" And rs.Fields("type_id").Value <> "880" And bSlot4Was880 Then
                ' move everything from 4 to 10 and 5 to 11
                rs.Fields("type_id").Value = "880"
                rs.Fields("board_id").Value = "10"
                bModifyBoards = True
            End If

            If rs.Fields("slot_number").Value = "11" And rs.Fields("type_id").Value <> "881" And bSlot5Was881 Then
                rs.Fields("type_id").Value = "881"
                rs.Fields("board_id").Value = "11"
                bModifyBoards = True
            End If

            rs.Update()

            rs.MoveNext()

        End While
        rs.Close()

        frController.IncrementProgress()

        If bModifyBoards = True Then
            rs = Nothing
            rs = dbTgt.OpenRecordset("PhysicalDevices")
            While Not rs.EOF

                rs.Edit()

                ' All four checks read the board_id before any write. Without that, a device moved
                ' from 4 to 10 would be moved back to 4 by the test on 10 in the same row.
                If rs.Fields("board_id").Value = "4" Then
                    ' means a type 880 board will be moved to slot 10
                    bWas880 = True
                End If

                If rs.Fields("board_id").Value = "5" Then
                    bWas881 = True
                End If

                If rs.Fields("board_id").Value = "10" Then
                    b880 = True
                End If

                If rs.Fields("board_id").Value = "11" Then
                    b881 = True
                End If

                ' Net effect per device: board 4 becomes 10, 5 becomes 11, 10 becomes 4 and 11
                ' becomes 5. Other ids are unchanged.
                If bWas880 = True Then
                    rs.Fields("board_id").Value = "10"
                    bWas880 = False
                End If

                If bWas881 = True Then
                    rs.Fields("board_id").Value = "11"
                    bWas881 = False
                End If

                If b880 = True Then
                    rs.Fields("board_id").Value = "4"
                    b880 = False
                End If
                If b881 = True Then
                    rs.Fields("board_id").Value = "5"
                    b881 = False
                End If

                rs.Update()

                rs.MoveNext()

            End While
            rs.Close()
        End If

        frController.IncrementProgress()

        Dim nFeatureCodeCount As Short
        nFeatureCodeCount = 0

        rs = dbTgt.OpenRecordset("FeatureCodes")
        ' MoveLast makes RecordCount count every row. An empty table makes MoveLast raise an
        ' error, which goes to ErrorHandler.
        rs.MoveLast()
        nFeatureCodeCount = rs.RecordCount
        ' Only a count of exactly 137 adds the code, so a table already at 138 is left alone when
        ' the delta runs again.
        If nFeatureCodeCount = 137 Then
            ' Add Feature Code for 929-1500
            frController.AddFeatureCode("333", 138, False, False, False)
        End If
        rs.Close()

        frController.IncrementProgress()

        rs = Nothing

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

        rs = Nothing

        rs = dbTgt.OpenRecordset("DelayedMajor")
        ' Only the first row of DelayedMajor and of FlashDatabaseSave is checked.
        If rs.Fields("default_time").Value = "00:01" Then
            Dim rsFds As Recordset
            rsFds = dbTgt.OpenRecordset("FlashDatabaseSave")
            rsFds.Edit()
            ' A save time of "02:00" or "01:50" becomes "23:00". Otherwise the pending edit is
            ' dropped when rsFds closes without Update.
            If rsFds.Fields("flash_save_time").Value = "02:00" Or rsFds.Fields("flash_save_time").Value = "01:50" Then
                rsFds.Fields("flash_save_time").Value = "23:00"
                rsFds.Update()
            End If
            rsFds.Close()

        End If
        rs.Close()
        frController.IncrementProgress()

        GoTo EndRoutine

ErrorHandler:

        Dim strProcName As String
        strProcName = "delta112135"

        ' True runs the failing statement again. False goes straight to EndRoutine, so later steps
        ' are not done and their progress is not reported.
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
