''' <summary>
''' Rewrites extension-related rows of a DAO database for batches of devices and mailboxes passed in
''' as parallel arrays, where the entries at one index in each array describe the same item. Most
''' routines open dynaset recordsets on named queries or tables, find each item with FindFirst, edit
''' or delete the first match in place, and close the recordsets at the end.
''' RemoveAssociatedMailboxFlags instead builds joined UPDATE statements and runs them in groups.
''' Soft phone devices also get a MAC address derived from the new extension. The routines share no
''' module-level state and work only through the database passed in.
''' </summary>
Module ChangeExtension

    'Changes device extensions in the Devices table of the PBX Database
    Public Sub ChangeExtensions(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrDeviceIDs As Object, ByRef arrNewExtensions As Object)

        Dim deviceType As Integer
        Dim nCounter As Integer
        Dim rstDevices As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rstInterface As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String
        Dim tempMACAddress As String

        Dim nLo As Integer
        ' The bounds come from the device ID array alone, and arrNewExtensions is read at the same
        ' indexes, so it must cover at least that range.
        nLo = LBound(arrDeviceIDs, 1)

        Dim nHigh As Integer
        nHigh = UBound(arrDeviceIDs, 1)

        ' One dynaset serves the whole batch, and FindFirst repositions it for each device, so
        ' only the first row with a matching device_id is changed.
        rstDevices = dbDatabase.OpenRecordset("sqVbExtensions", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

        For nCounter = nLo To nHigh
            ' The ID is concatenated without quotes, so the criterion compares device_id as a
            ' number.
            rstDevices.FindFirst("device_id = " & arrDeviceIDs(nCounter))
            If rstDevices.NoMatch = False Then
                rstDevices.Edit()
                ' The device type is read before any change and decides whether the interface
                ' record also needs a new MAC address.
                deviceType = rstDevices.Fields("device_type").Value
                If deviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
                    ' The interface recordset is opened and closed once per soft phone, inside the
                    ' device edit, and the device's own Update only comes after it.
                    rstInterface = dbDatabase.OpenRecordset("IPNetworkConfigurations", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
                    rstInterface.FindFirst("device_id = " & arrDeviceIDs(nCounter))
                    If rstInterface.NoMatch = False Then
                        rstInterface.Edit()
                        ' Here strSQL holds the fixed leading part of the MAC address, not SQL,
                        ' and the extension supplies the rest.
                        strSQL = "A1:21:00:0"
                        tempMACAddress = "" & arrNewExtensions(nCounter)
                        ' Zeros in the extension become A before padding, so the leading pad zeros
                        ' stay zeros; for example, extension 102 becomes 1A2, is padded to 001A2,
                        ' is split into 0:01:A2 and is stored as A1:21:00:00:01:A2.
                        tempMACAddress = Replace(tempMACAddress, "0", "A")
                        ' The loop pads to five characters; of a longer extension only the first five
                        ' go into the address.
                        Do While Len(tempMACAddress) < 5
                            tempMACAddress = "0" + tempMACAddress
                        Loop
                        ' Characters 1, 2–3 and 4–5 are joined with colons to form the last three
                        ' fields of the address.
                        tempMACAddress = Mid(tempMACAddress, 1, 1) + ":" + Mid(tempMACAddress, 2, 2) + ":" + Mid(tempMACAddress, 4, 2)
                        rstInterface.Fields("device_mac_address").Value = strSQL & tempMACAddress
                        rstInterface.Update(, False)
                    End If
                    rstInterface.Close()
                End If

                ' The new extension is written for every device that is found, whatever its type,
                ' and devices whose ID is not found are skipped silently.
                rstDevices.Fields("extension").Value = arrNewExtensions(nCounter)
                rstDevices.Update(, False)
            End If
        Next nCounter
        rstDevices.Close()

    End Sub

    'Changes the extensions of mailboxes associated with a SIP soft phone or a remote mailbox device
    Public Sub ChangeAssociatedMailboxExtensions(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrOldExtensions As Object, ByRef arrNewExtensions As Object)

        Dim nCounter As Integer
        Dim nHigh As Integer
        Dim nLo As Integer
        Dim rstLocalMailboxes As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rstQuerySIPMailboxesAssoc As Microsoft.Office.Interop.Access.Dao.Recordset

        ' The old and new extension arrays are walked in step by the same index.
        nLo = LBound(arrOldExtensions, 1)
        nHigh = UBound(arrOldExtensions, 1)

        rstLocalMailboxes = dbDatabase.OpenRecordset("sqVbMailboxes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
        rstQuerySIPMailboxesAssoc = dbDatabase.OpenRecordset("QuerySIPMailboxesAssoc", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

        For nCounter = nLo To nHigh
            ' Embedded double quotes are doubled so the extension stays one quoted string literal
            ' in the criterion; for example, 12"3 becomes "12""3".
            rstLocalMailboxes.FindFirst("extension = """ & Replace("" & arrOldExtensions(nCounter), """", """""") & """")
            If rstLocalMailboxes.NoMatch = False Then
                rstLocalMailboxes.Edit()
                rstLocalMailboxes.Fields("extension").Value = arrNewExtensions(nCounter)
                rstLocalMailboxes.Update(, False)
            Else
                ' The association query is searched only when no row in sqVbMailboxes has the old
                ' extension, so each extension is renamed in at most one of the two sources.
                rstQuerySIPMailboxesAssoc.FindFirst("extension = """ & Replace("" & arrOldExtensions(nCounter), """", """""") & """")
                If rstQuerySIPMailboxesAssoc.NoMatch = False Then
                    rstQuerySIPMailboxesAssoc.Edit()
                    rstQuerySIPMailboxesAssoc.Fields("extension").Value = arrNewExtensions(nCounter)
                    rstQuerySIPMailboxesAssoc.Update(, False)
                End If
            End If
        Next nCounter

        rstLocalMailboxes.Close()
        rstQuerySIPMailboxesAssoc.Close()
    End Sub

    'Changes the name and node id of a device and mailbox
    Public Sub ChangeMailboxFields(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrOwnerDeviceIDs As Object, ByRef arrExtensions As Object, ByRef arrDescriptions As Object, ByRef arrUsernames As Object, ByRef arrNodeIDs As Object, ByRef arrStationFlags As Object)

        Dim nCounter As Integer
        Dim nHigh As Integer
        Dim nLo As Integer

        Dim rstLocalMailboxes, rstPhoneDevices As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rstLocalSIPMailboxes As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rstLocalOffNodeMailboxes As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rstSIPMBDeviceRecord As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String

        ' All six input arrays are indexed over the bounds of arrOwnerDeviceIDs.
        nLo = LBound(arrOwnerDeviceIDs, 1)
        nHigh = UBound(arrOwnerDeviceIDs, 1)
        rstLocalMailboxes = dbDatabase.OpenRecordset("sqVbMailboxes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
        rstLocalSIPMailboxes = dbDatabase.OpenRecordset("LocalMailboxes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
        rstLocalOffNodeMailboxes = dbDatabase.OpenRecordset("OffNodeMailboxes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
        rstSIPMBDeviceRecord = dbDatabase.OpenRecordset("SIPMBDevices", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
        rstPhoneDevices = dbDatabase.OpenRecordset("Devices", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

        For nCounter = nLo To nHigh
            strSQL = "extension = """ & Replace("" & arrExtensions(nCounter), """", """""") & """ AND device_type IN (1107,1108,201,202,203)"

            ' This looks for a device with this extension among device types 1107, 1108, 201, 202
            ' and 203, and only the first match is handled.
            rstPhoneDevices.FindFirst("extension = """ & Replace("" & arrExtensions(nCounter), """", """""") & """ AND device_type IN (1107,1108,201,202,203)")
            If rstPhoneDevices.NoMatch = False Then
                ' SIP mailbox devices are edited directly in Devices, and any other matched type
                ' falls to the mailbox branch below.
                If rstPhoneDevices.Fields("device_type").Value = DEVICE_TYPE_SIP_ASSOCIATED_MAILBOX _
                Or rstPhoneDevices.Fields("device_type").Value = DEVICE_TYPE_SIP_UNASSOCIATED_MAILBOX Then
                    rstPhoneDevices.Edit()

                    ' Passing an object reference instead of an array for descriptions or
                    ' usernames leaves that column unchanged.
                    If (VarType(arrDescriptions) <> vbObject) Then
                        rstPhoneDevices.Fields("Description").Value = arrDescriptions(nCounter)
                    End If
                    If (VarType(arrUsernames) <> vbObject) Then
                        rstPhoneDevices.Fields("UserName").Value = arrUsernames(nCounter)
                    End If
                    ' An unassociated SIP mailbox is switched to the associated type as part of
                    ' this same edit.
                    If rstPhoneDevices.Fields("device_type").Value = DEVICE_TYPE_SIP_UNASSOCIATED_MAILBOX Then
                        rstPhoneDevices.Fields("device_type").Value = DEVICE_TYPE_SIP_ASSOCIATED_MAILBOX
                    End If
                    rstPhoneDevices.Fields("node_id").Value = arrNodeIDs(nCounter)

                    ' The notification station is set only when this entry's station flag is true
                    ' and a SIPMBDevices row names this device as sip_device_id.
                    If arrStationFlags(nCounter) Then
                        rstSIPMBDeviceRecord.FindFirst("sip_device_id = " & rstPhoneDevices.Fields("device_id").Value)
                        If Not rstSIPMBDeviceRecord.NoMatch Then
                            rstSIPMBDeviceRecord.Edit()
                            rstSIPMBDeviceRecord.Fields("message_notification_station_id").Value = arrOwnerDeviceIDs(nCounter)
                            rstSIPMBDeviceRecord.Update(, False) 'recordset commit
                        End If
                    End If

                    ' The Devices edit is committed after the SIPMBDevices row, which was
                    ' committed on its own.
                    rstPhoneDevices.Update(, False)
                Else 'its a SIP mailbox, special update required for associated extensions
                    rstLocalMailboxes.FindFirst("extension = """ & Replace("" & arrExtensions(nCounter), """", """""") & """")
                    If rstLocalMailboxes.NoMatch = False Then
                        rstLocalMailboxes.Edit()

                        If (VarType(arrDescriptions) <> vbObject) Then
                            rstLocalMailboxes.Fields("Description").Value = arrDescriptions(nCounter)
                        End If
                        If (VarType(arrUsernames) <> vbObject) Then
                            rstLocalMailboxes.Fields("UserName").Value = arrUsernames(nCounter)
                        End If

                        ' Only a mailbox that is not yet associated gets its flag set and its
                        ' node, notification station or remote extension changed, while an
                        ' associated one keeps these and takes only description and username.
                        If rstLocalMailboxes.Fields("associated_flag").Value = False Then
                            rstLocalMailboxes.Fields("associated_flag").Value = True

                            If rstLocalMailboxes.Fields("device_type").Value = DEVICE_TYPE_LOCAL_MAILBOX Then
                                If arrStationFlags(nCounter) Then
                                    ' The LocalMailboxes lookup only confirms that the device
                                    ' exists there, and the station ID is written through the
                                    ' sqVbMailboxes row.
                                    rstLocalSIPMailboxes.FindFirst("device_id = " & rstLocalMailboxes.Fields("device_id").Value)
                                    If Not rstLocalSIPMailboxes.NoMatch Then
                                        rstLocalMailboxes.Fields("message_notification_station_id").Value = arrOwnerDeviceIDs(nCounter)
                                    End If
                                End If
                            ElseIf rstLocalMailboxes.Fields("device_type").Value = DEVICE_TYPE_OFF_NODE_MAILBOX Then
                                ' For off-node mailboxes, the remote mailbox extension is set to
                                ' the mailbox's own extension when the device appears in
                                ' OffNodeMailboxes.
                                rstLocalOffNodeMailboxes.FindFirst("device_id = " & rstLocalMailboxes.Fields("device_id").Value)
                                If Not rstLocalOffNodeMailboxes.NoMatch Then
                                    rstLocalMailboxes.Fields("remote_mailbox_extension").Value = arrExtensions(nCounter)
                                End If
                            End If
                            rstLocalMailboxes.Fields("node_id").Value = arrNodeIDs(nCounter)
                        End If

                        ' This commits all the field changes made above, even when only the
                        ' description or username changed.
                        rstLocalMailboxes.Update(, False)
                    End If
                End If
            End If
        Next nCounter

        rstPhoneDevices.Close()
        rstLocalMailboxes.Close()
        rstLocalSIPMailboxes.Close()
        rstLocalOffNodeMailboxes.Close()
        rstSIPMBDeviceRecord.Close()

    End Sub

    ''' <summary>
    ''' Undoes mailbox association for the given old extensions with set-based UPDATE statements
    ''' rather than per-row recordset edits, sending the extensions in groups of at most 1000.
    ''' </summary>
    Public Sub RemoveAssociatedMailboxFlags(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrOldExtensions As Object)

        Dim nCounter As Integer
        Dim nHigh As Integer
        Dim nLo As Integer
        Dim rstQuery As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim lngNodeID As Integer
        Dim nSQLExtensionCount As Integer
        Dim nSQLLimit As Short
        Dim myList As String
        Dim mySQLUpdate, mySQLUpdate1 As String

        nLo = LBound(arrOldExtensions, 1)
        nHigh = UBound(arrOldExtensions, 1)
        ' This counts the extensions still to be sent, and it drops by 1000 after each group.
        nSQLExtensionCount = nHigh - nLo + 1


        'default node number is local node number - on node mailboxes
        rstQuery = dbDatabase.OpenRecordset("QueryLocalNodeNumber", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        ' The node_id is read from the first row of the query, and every cleared mailbox and SIP
        ' device is moved back to this node.
        lngNodeID = rstQuery.Fields("node_id").Value

        rstQuery.Close()

        'run database SQL statements in groups of 1000 records.
        nSQLLimit = 1000

        'first group begins at index 0.
        nHigh = -1

        'loop until all extensions are processed.
        Do
            'begin next group at lowest index not processed.
            nLo = nHigh + 1

            'process one group.
            If nSQLExtensionCount < nSQLLimit Then
                ' For example, with 2500 extensions the groups cover indexes 0–999, 1000–1999 and
                ' 2000–2499, after which the count is -500 and the loop ends.
                nHigh = nHigh + nSQLExtensionCount
            Else
                nHigh = nHigh + nSQLLimit
            End If

            'build SQL string for this group of extensions
            myList = " WHERE Devices.extension IN ("
            ' Group indexes start at 0 whatever LBound returned, so the array is read as
            ' zero-based.
            For nCounter = nLo To nHigh
                If nCounter <> nLo Then
                    myList = myList & ", "
                End If
                ' Each extension is quoted with its inner quotes doubled, giving for example IN
                ' ("101", "102").
                myList = myList & """" & Replace("" & arrOldExtensions(nCounter), """", """""") & """"
            Next nCounter
            myList = myList & ")"

            'update device SQL
            mySQLUpdate = "UPDATE Devices" _
                        & " INNER JOIN Mailboxes ON Devices.device_id = Mailboxes.device_id" _
                        & " SET Devices.node_id = " & lngNodeID & "," _
                        & " Mailboxes.associated_flag = False" _
                        & myList
            ' This clears associated_flag on each mailbox joined to a listed device and resets
            ' that device's node to the local node.
            dbDatabase.Execute(mySQLUpdate)

            'Note: Single Device Model.
            'JAVA Client Application uses soft phone extension to MAC address translation.

            'update SIP MB SQL
            mySQLUpdate1 = "UPDATE Devices" _
                        & " INNER JOIN SIPMBDevices ON Devices.device_id = SIPMBDevices.sip_device_id " _
                        & " SET Devices.node_id = " & lngNodeID & "," _
                        & " SIPMBDevices.message_notification_station_id = 1," _
                        & " Devices.device_type = 1108" _
                        & myList
            ' For listed devices that have a SIPMBDevices row, this resets the notification
            ' station to 1 and sets device_type to 1108 along with the local node.
            dbDatabase.Execute(mySQLUpdate1)

            'loop until all extensions are processed.
            nSQLExtensionCount = nSQLExtensionCount - nSQLLimit
        Loop While nSQLExtensionCount > 0

    End Sub

    'Deletes the ID for the secondary extension on a SIP mailbox (so that it becomes a single extension mailbox)
    Public Sub DeleteAssociatedExtensionIDs(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrOldExtensions As Object)

        Dim nCounter As Integer
        Dim nHigh As Integer
        Dim nLo As Integer
        Dim rstMailboxes As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String

        ' The bounds of the old extension array set the range that is walked.
        nLo = LBound(arrOldExtensions, 1)
        nHigh = UBound(arrOldExtensions, 1)
        rstMailboxes = dbDatabase.OpenRecordset("sqVbMailboxes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

        For nCounter = nLo To nHigh
            strSQL = "extension = """ & Replace("" & arrOldExtensions(nCounter), """", """""") & """ AND device_type =  203"
            ' This finds the first sqVbMailboxes row with this extension and device_type 203, only
            ' that row is deleted, and unmatched extensions are ignored.
            rstMailboxes.FindFirst("extension = """ & Replace("" & arrOldExtensions(nCounter), """", """""") & """ AND device_type =  203")
            If rstMailboxes.NoMatch = False Then
                rstMailboxes.Delete()
            End If
        Next nCounter

        ' Closing releases the recordset, since each Delete already took effect when it was
        ' called.
        rstMailboxes.Close()

    End Sub

End Module
