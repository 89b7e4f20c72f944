''' <summary>
''' Appends one DeviceDigitTranslation row for a device and input through an append-only table
''' recordset that Add opens, fills and closes itself, so the caller keeps no recordset state.
''' </summary>
Friend Class AddDigitTranslation
    Private Const DIGIT_TRANSLATION_HANGUP As Short = 8
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer, _
                   ByRef intDigitTranslationInput As Short)
        With dbDatabase.OpenRecordset("DeviceDigitTranslation", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                .Item("input_id").Value = intDigitTranslationInput
                ' Input 1 is always set to hang up; any other input leaves action_type_id to the
                ' table default.
                If intDigitTranslationInput = 1 Then
                    .Item("action_type_id").Value = DIGIT_TRANSLATION_HANGUP
                End If
            End With
            ' Update saves the row begun by AddNew; closing first would drop it.
            .Update()

            .Close()
        End With
    End Sub
End Class
