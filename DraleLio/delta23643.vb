' For each phantom device listed by QueryPhantoms, reads that device's programmable keys through
' the parameter query QueryKeysetProgrammableKeys. Only when none of those keys has an id above 9
' does it copy the default keys above 9 into StationProgrammableKeys for the device. The defaults
' come from QueryKeysetDefaultProgrammableKeys with its parameter fixed at 1. A device already
' holding a key above 9 is left untouched. Progress advances once after all devices are done.
Imports Microsoft.Office.Interop.Access

Class delta23643
    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String
        Return "2.3.6.43"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function

    Public Function PertainsToMinorVersion() As Integer
        Return 3
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        Return 6
    End Function

    Public Function PertainsToBuildID() As Integer
        Return 43
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Dao.Database, ByRef dbTgt As Dao.Database, ByRef frController As frMain)
        On Error GoTo ErrorHandler

        Dim rsDeviceList As Dao.Recordset
        Dim rsKeysetKeys As Dao.Recordset
        Dim rsProgKeys As Dao.Recordset
        Dim rsKeysetDefaultKeys As Dao.Recordset
        Dim qdfKeysetProgKeys As Dao.QueryDef
        Dim qdfKeysetDefaults As Dao.QueryDef
        Dim nDeviceID As Integer
        Dim nKeyCount As Short
        Dim bKeyFieldFound As Boolean

        ' Forward-only is enough, because the device list is walked once, front to back.
        rsDeviceList = dbTgt.OpenRecordset("QueryPhantoms", Dao.RecordsetTypeEnum.dbOpenForwardOnly)

        Do Until rsDeviceList.EOF
            ' Get the device id
            nDeviceID = rsDeviceList.Fields("device_id").Value

            ' Check and see if the phantom device has any keys other than 1-9. if so, do NOT
            ' migrate default keys.
            qdfKeysetProgKeys = dbTgt.QueryDefs("QueryKeysetProgrammableKeys")
            ' The stored query is fetched again on each pass, and its first parameter receives the
            ' current device id before the recordset is opened.
            qdfKeysetProgKeys.Parameters(0).Value = nDeviceID

            rsKeysetKeys = qdfKeysetProgKeys.OpenRecordset()
            nKeyCount = rsKeysetKeys.RecordCount
            bKeyFieldFound = False

            Do Until rsKeysetKeys.EOF
                ' Any single id above 9 marks the device, and keys 1 to 9 never set the flag. The
                ' loop still reads to the end before closing.
                If rsKeysetKeys.Fields("station_programmable_key_id").Value > 9 Then
                    bKeyFieldFound = True
                End If
                rsKeysetKeys.MoveNext()
            Loop
            rsKeysetKeys.Close()
            rsKeysetKeys = Nothing

            ' Opened for every device, even one that gets no rows, and closed at the end of each
            ' pass.
            rsProgKeys = dbTgt.OpenRecordset("StationProgrammableKeys")
            If bKeyFieldFound = False Then
                ' Copy from QueryKeysetDefaultProgrammableKeys
                qdfKeysetDefaults = dbTgt.QueryDefs("QueryKeysetDefaultProgrammableKeys")
                ' The parameter is always 1, whatever the device, so every qualifying phantom
                ' receives the same set of default keys.
                qdfKeysetDefaults.Parameters(0).Value = 1

                rsKeysetDefaultKeys = qdfKeysetDefaults.OpenRecordset(Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                Do Until rsKeysetDefaultKeys.EOF
                    ' Keys 1 to 9 are skipped to match the test above. For example, defaults with
                    ' ids 5, 10 and 12 add two rows for the device, with ids 10 and 12.
                    If rsKeysetDefaultKeys.Fields("keyset_default_programmable_key_id").Value > 9 Then
                        rsProgKeys.AddNew()
                        rsProgKeys.Fields("device_id").Value = nDeviceID
                        rsProgKeys.Fields("station_programmable_key_id").Value = rsKeysetDefaultKeys.Fields("keyset_default_programmable_key_id").Value
                        rsProgKeys.Fields("type_id").Value = rsKeysetDefaultKeys.Fields("type_id").Value
                        rsProgKeys.Fields("field_value").Value = rsKeysetDefaultKeys.Fields("field_value").Value
                        rsProgKeys.Fields("field_device_id").Value = rsKeysetDefaultKeys.Fields("field_device_id").Value
                        rsProgKeys.Fields("field_system_speed_dial_id").Value = rsKeysetDefaultKeys.Fields("field_system_speed_dial_id").Value
                        rsProgKeys.Fields("number_of_calls").Value = rsKeysetDefaultKeys.Fields("number_of_calls").Value
                        rsProgKeys.Update()
                    End If
                    rsKeysetDefaultKeys.MoveNext()
                Loop
                rsKeysetDefaultKeys.Close()
            End If
            rsProgKeys.Close()

            rsDeviceList.MoveNext()
        Loop

        rsDeviceList.Close()

        frController.IncrementProgress()

HandleWay:
        Exit Sub

ErrorHandler:
        If HandleException("delta23643") Then Resume
        Resume HandleWay
    End Sub
End Class
