''' <summary>
''' Appends a PageZones row for a device and gives it the number just after the unbroken run of zone
''' numbers starting at 0. All zones are read in number order before the table is reopened
''' append-only for the write.
''' </summary>
<System.Runtime.InteropServices.ProgId("AddPageZones_NET.AddPageZones")> Public Class AddPageZones
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer)
        Dim sSQL As String
        Dim intCurrentPageZone As Short
        Dim intHighestPageZone As Short
        Dim rs1, rs2 As Microsoft.Office.Interop.Access.Dao.Recordset

        sSQL = "SELECT * FROM PageZones ORDER BY PageZones.page_zone_number;"

        rs1 = dbDatabase.OpenRecordset(sSQL)

        ' Starting at -1 gives zone 0 when the table is empty or its lowest number isn't 0.
        intHighestPageZone = -1
        intCurrentPageZone = -1

        'get the highest page zone number
        With rs1
            Do While Not .EOF

                intCurrentPageZone = .Fields("page_zone_number").Value

                If intCurrentPageZone > intHighestPageZone Then
                    ' Only a number exactly one above the highest extends the run; at the first
                    ' gap, MoveLast makes the next MoveNext end the loop. With zones 0, 1, 2, 5
                    ' the new zone is 3, and a repeated number is skipped.
                    If intCurrentPageZone = intHighestPageZone + 1 Then
                        intHighestPageZone = intCurrentPageZone
                    Else
                        .MoveLast(0)
                    End If
                End If

                .MoveNext()
            Loop
        End With

        rs1.Close()

        rs2 = dbDatabase.OpenRecordset("PageZones", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
        intHighestPageZone = intHighestPageZone + 1

        With rs2
            .AddNew()
            .Fields("device_id").Value = lngDeviceID
            .Fields("page_zone_number").Value = intHighestPageZone
            .Update()
        End With

        rs2.Close()

        rs1 = Nothing
        rs2 = Nothing
    End Sub
End Class
