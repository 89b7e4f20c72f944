Imports Microsoft.Office.Interop.Access.Dao

Module CleanUpDeviceORderingTable

    ''' <summary>
    ''' Closes gaps in the order values of one device type's DeviceOrdering rows by walking them in
    ''' ascending order and counting from 1.
    ''' </summary>
    Public Sub CleanDeviceOrderingTable(ByRef dbDatabase As Database, ByRef nDeviceType As Short)

        Dim m_strSQL As String     'SQL statement
        Dim m_lngOrder As Int16  'temporary points to the order value

        'Process each record in the recordset and correct the ordering
        'if necessary.  The correction is only needed when a new item is added.

        'get the records 
        m_strSQL = "SELECT * FROM DeviceOrdering INNER JOIN Devices ON DeviceOrdering.device_id = Devices.device_id"
        ' The type is put into the SQL as a number, so only Devices rows of exactly that type are
        ' renumbered.
        m_strSQL = m_strSQL & " WHERE Devices.device_type = " & CStr(nDeviceType) & " ORDER BY DeviceOrdering.order;"

        Dim recSet As Recordset = dbDatabase.OpenRecordset(m_strSQL)

        'initialize the order counter
        m_lngOrder = 0

        'loop through the records and correct the order when necessary
        With recSet
            While Not .EOF
                m_lngOrder = m_lngOrder + 1
                ' An order is only ever lowered, never raised; orders 1, 2, 4, 7 become 1, 2, 3,
                ' 4.
                If m_lngOrder < .Fields("order").Value Then
                    .Edit()
                    .Fields("Order").Value = m_lngOrder
                    .Update()
                End If
                .MoveNext()
            End While

            .Close()
        End With


    End Sub

End Module
