' Upgrade step for 6.0.11.81. Only when Range601181 is 1, it zeroes both key map ids on each
' Keysets row whose device_id also appears in QueryPhantoms. It walks the joined recordset,
' editing and updating one row before moving to the next. It reports one progress unit whether or
' not the branch ran.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta601181

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.0.11.81"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 11
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 81
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim dbRs As Recordset
        Dim dbSQL As String
        Dim lngKeysetKeyMapID As Integer
        Dim lngAltKeysetKeyMapID As Integer

        If Range601181 = 1 Then
            'special case
            'clear out phantom devices assigned to attendant console keysets
            dbSQL = "SELECT Keysets.device_id, Keysets.keyset_key_map_id, Keysets.alternate_keyset_key_map_id FROM Keysets INNER JOIN QueryPhantoms ON Keysets.device_id = QueryPhantoms.device_id"
            dbRs = dbTgt.OpenRecordset(dbSQL)
            Do While Not dbRs.EOF
                dbRs.Edit()
                lngKeysetKeyMapID = dbRs.Fields("keyset_key_map_id").Value
                lngAltKeysetKeyMapID = dbRs.Fields("alternate_keyset_key_map_id").Value
                ' Ids that are already 0 are left as they are. A row with both ids at 0 still goes
                ' through Edit and Update, with nothing changed.
                If lngKeysetKeyMapID <> 0 Then
                    dbRs.Fields("keyset_key_map_id").Value = 0
                End If
                If lngAltKeysetKeyMapID <> 0 Then
                    dbRs.Fields("alternate_keyset_key_map_id").Value = 0
                End If
                ' Update has to come before MoveNext, because moving off an edited record without
                ' Update drops the pending changes.
                dbRs.Update(UpdateTypeEnum.dbUpdateRegular, False)
                dbRs.MoveNext()
            Loop
            dbRs.Close()
        End If


        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        ' When HandleException returns True, Resume runs the failed statement again. Otherwise the
        ' step ends through Proc_Exit.
        If HandleException("delta601181") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
