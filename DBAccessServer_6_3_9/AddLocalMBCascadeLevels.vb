''' <summary>
''' Adds and deletes cascade-level rows for local mailboxes. Primary and alternate levels are kept
''' in two tables, and boolIsPrimary chooses between them. Add and Delete pick the table the same
''' way, so a row has to be deleted with the same flag it was added with.
''' </summary>
Friend Class AddLocalMBCascadeLevels
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer, _
                   ByRef byteCascadeLevel As Byte, _
                   ByRef boolIsPrimary As Boolean, _
                   ByRef boolAssociated As Boolean, _
                   ByRef strExtension As String, _
                   ByRef strOutgoing As String)
        Dim rcsAction As Microsoft.Office.Interop.Access.Dao.Recordset

        If boolIsPrimary = True Then
            rcsAction = dbDatabase.OpenRecordset("LocalMailboxPrimaryCascadeLevels")
        Else
            rcsAction = dbDatabase.OpenRecordset("LocalMailboxAlternateCascadeLevels")
        End If

        With rcsAction
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                .Item("cascade_level").Value = byteCascadeLevel
                ' The two tables use differently prefixed column names, so the same flag also
                ' picks the fields.
                If boolIsPrimary = True Then
                    ' The notification number always starts empty; only the outgoing access comes
                    ' from the caller.
                    .Item("primary_notification_number").Value = ""
                    .Item("primary_outgoing_access").Value = strOutgoing
                Else
                    .Item("alternate_notification_number").Value = ""
                    .Item("alternate_outgoing_access").Value = strOutgoing
                End If
            End With
            .Update()

            .Close()
        End With
    End Sub

    Public Sub Delete(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                      ByRef boolIsPrimary As Boolean, _
                      ByRef longDeviceID As Integer, _
                      ByRef byteCascadeLevel As Byte)
        Dim boolDone As Boolean
        Dim rcsAction As Microsoft.Office.Interop.Access.Dao.Recordset

        If boolIsPrimary = True Then
            rcsAction = dbDatabase.OpenRecordset("LocalMailboxPrimaryCascadeLevels")
        Else
            rcsAction = dbDatabase.OpenRecordset("LocalMailboxAlternateCascadeLevels")
        End If

        boolDone = False

        With rcsAction
            ' An empty table skips the scan, so nothing is deleted.
            If .EOF = False Then
                .MoveFirst()
                ' The scan stops at the first row that matches both device and level, so at most
                ' one row is removed; with no match the loop runs to EOF and the table is left
                ' unchanged.
                Do While boolDone = False And .EOF = False
                    If .Fields("device_id").Value = longDeviceID And .Fields("cascade_level").Value = byteCascadeLevel Then
                        .Delete()
                        boolDone = True
                    Else
                        .MoveNext()
                    End If
                Loop
            End If
        End With

        rcsAction.Close()
    End Sub
End Class
