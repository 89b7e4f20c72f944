''' <summary>
''' Inserts a row into the Devices table and returns its device ID. Init reads the local node number
''' from a saved query into the shared Common.g_lngNodeID. Add uses that value when no node is
''' passed, so Init should run before Add is called without a node.
''' </summary>
Friend Class AddDevices
    Public Sub Init(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database)
        Const cstrQueryLocalNodeNumber As String = "QueryLocalNodeNumber"

        With dbDatabase.OpenRecordset(cstrQueryLocalNodeNumber, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
            Common.g_lngNodeID = .Fields("node_id").Value
            .Close()
        End With
    End Sub

    Public Function Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                        ByRef lngDeviceID As Integer, _
                        ByRef intDeviceType As Short, _
                        ByRef strExtension As String, _
                        Optional ByRef vNodeID As Object = Nothing, _
                        Optional ByRef strOptionalDescription As Object = Nothing, _
                        Optional ByRef strOptionalUsername As Object = Nothing) As Integer
        With dbDatabase.OpenRecordset("Devices", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            .AddNew()
            With .Fields
                ' A zero ID means none was given: the field is left unset so the table supplies
                ' its own value for the new row.
                If lngDeviceID <> 0 Then
                    .Item("device_id").Value = lngDeviceID
                End If
                .Item("extension").Value = strExtension
                .Item("device_type").Value = intDeviceType
                ' Omitted optional arguments stay Nothing, so they fall back to the cached node
                ' and to empty description and user name strings.
                .Item("node_id").Value = IIf(IsNothing(vNodeID) = True, Common.g_lngNodeID, vNodeID)
                .Item("Description").Value = IIf(IsNothing(strOptionalDescription) = True, "", strOptionalDescription)
                .Item("UserName").Value = IIf(IsNothing(strOptionalUsername) = True, "", strOptionalUsername)

                ' This is read before Update, so it returns the ID just assigned, or the value the
                ' new row already holds when lngDeviceID was 0.
                Add = .Item("device_id").Value
            End With
            .Update()

            .Close()
        End With
    End Function
End Class
