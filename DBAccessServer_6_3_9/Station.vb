' Dispatches numbered station tasks against a DAO database: DoTask maps a task id to one of six
' private routines that add stations, rename or delete them, or convert existing stations to other
' device types. Every routine takes its input from arrTaskData, a variant array whose shape
' depends on the task, and writes through Execute-d SQL, DAO recordsets and helper classes
' (AddDevices, AddStations, AddGenericTable and others) that are created per call and given the
' database through Init before Add is used. The routines have no error handlers of their own, so
' any failure travels back to DoTask, which shows a message and returns the error number.
' SwapFields and SwapIDs are shared helpers that exchange values between two records or two device
' ids, and ConvertPhonesToPhantoms reuses Change_QueryStations to delete a device.
Imports DAO = Microsoft.Office.Interop.Access.Dao

'This class implements methods related to Station table
Friend Class Station

    ''' <summary>
    ''' Returns 0 when the chosen routine finishes and Err.Number when anything fails. nDeviceType
    ''' is only passed on for task 1; the other tasks take everything from arrTaskData.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        ' This handler also catches errors raised inside the called routines, because none of them
        ' handle errors themselves; the Try in ConvertPhonesToPhantoms closes its recordsets and
        ' rethrows, so its errors land here as well.
        On Error GoTo DBAccessErr
        Select Case lTaskId
            Case 1
                Add_QueryStations(dbCurrent, nDeviceType, arrTaskData)
            Case 2
                Change_QueryStations(dbCurrent, arrTaskData)
            Case 30
                ConvertToIPStations(dbCurrent, arrTaskData)
            Case 44
                ConvertToElderixIPEndpoints(dbCurrent, arrTaskData)
            Case 54
                ConvertPhonesToPhantoms(dbCurrent, arrTaskData)
            Case 57
                ConvertDigitalToElderixIPEndpoints(dbCurrent, arrTaskData)
            Case Else
                ' The raised error is caught by the handler below, so an unknown task id gives the
                ' caller a return value of vbObjectError + 1 rather than an exception.
                Err.Raise(vbObjectError + 1, "DBAccessServer.Keyset", "Invalid task id is specified!")
        End Select
        ' Reached only when the dispatched routine returned without raising an error.
        DoTask = 0
DBAccessErrExit:
        Exit Function
DBAccessErr:
        ' Resume to the exit label clears the error state, so the caller receives the error number
        ' as the return value instead of an exception.
        Call ErrorMessageBox()
        DoTask = Err.Number
        Resume DBAccessErrExit
    End Function
    ''' <summary>
    ''' Adds one station per row of a two-dimensional arrTaskData. Columns are counted from the
    ''' lower bound of dimension 2: station id, extension, then board, port and circuit for wired
    ''' types. Each row gets a Devices row, whose returned id keys every later insert, and then
    ''' station, volatile, type-specific, IP, echo-config, forwarding, auto-list and speed-dial
    ''' rows.
    ''' </summary>
    Private Sub Add_QueryStations(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        ' Column positions are offsets from this lower bound, so a 0-based array reads id at 0,
        ' extension at 1, board at 2, port at 3 and circuit at 4, and a 1-based array shifts all
        ' of them by one.
        Dim nFirstCol As Integer = LBound(arrTaskData, 2)
        Dim nLastCol As Integer = UBound(arrTaskData, 2)
        Dim nFirstRow As Integer = LBound(arrTaskData, 1)
        Dim nLastRow As Integer = UBound(arrTaskData, 1)
        Dim rstQuery As Microsoft.Office.Interop.Access.Dao.Recordset
        ' Only the first record of the forward-only query is read; station_speed_dial_numbers is
        ' the number of speed-dial rows created for each new station further down.
        rstQuery = dbDatabase.OpenRecordset("QueryMetaDatabase", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        Dim nNumSpeedDialEntries As Short
        nNumSpeedDialEntries = rstQuery.Fields("station_speed_dial_numbers").Value
        rstQuery.Close()

        Dim objAddAuto As New AddGenericTable
        Dim nAutoId As Integer
        ' The device_id in the first row of this query is the list that every new station joins,
        ' whatever its type.
        rstQuery = dbDatabase.OpenRecordset("QueryAutoExtensionListStation", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        nAutoId = rstQuery.Fields("device_id").Value
        rstQuery.Close()

        Dim objAddDev As New AddDevices
        objAddDev.Init(dbDatabase)
        Dim objAddSL As New AddPhysicalDevices
        Dim objAddStn As New AddStations
        objAddStn.Init(dbDatabase)
        Dim objAddKeyset As New AddGenericTable
        Dim objAddStnVol As New AddGenericTable
        Dim objAddSingleline As New AddGenericTable
        Dim objAddBCh As New AddGenericTable
        Dim objAddGen As New AddGenericTable

        Dim nNewKeysetId As Integer
        Dim nAutoKeysetId As Integer
        ' Keyset-style types and SIP keysets also read the keyset auto list. For single line,
        ' B-channel and phantom types nAutoKeysetId stays 0, and only the keyset and SIP branches
        ' below use it.
        If nDeviceType = DEVICE_TYPE_KEYSET _
            Or nDeviceType = DEVICE_TYPE_IP_KEYSET _
            Or nDeviceType = DEVICE_TYPE_IP_SOFTPHONE _
            Or nDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT _
            Or nDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
            rstQuery = dbDatabase.OpenRecordset("QueryAutoExtensionListKeyset", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
            nAutoKeysetId = rstQuery.Fields("device_id").Value
            rstQuery.Close()
        ElseIf nDeviceType = DEVICE_TYPE_SIP_KEYSET Then
            rstQuery = dbDatabase.OpenRecordset("QueryAutoExtensionListKeyset", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
            nAutoKeysetId = rstQuery.Fields("device_id").Value
            rstQuery.Close()
        ElseIf nDeviceType = DEVICE_TYPE_SINGLE_LINE _
            Or nDeviceType = DEVICE_TYPE_IP_SINGLE_LINE Then
        ElseIf nDeviceType = DEVICE_TYPE_BCHANNEL_STATION Then
            'not supported for add
        End If

        ' AddAll is called once per new station below, with True for the keyset, SIP and phantom
        ' branches and False for single line and B-channel stations.
        Dim objAddSPK As New AddStnProgrammableKeys
        objAddSPK.Init(dbDatabase)
        Dim objAddFwd As New AddGenericTable
        Dim objAddFPath As New AddGenericTable

        Dim i As Short
        ' i is a Short, so the row bounds of arrTaskData must fit in the Short range or the loop
        ' counter overflows.
        For i = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)

            Dim nStationId As Integer
            Dim nBoardId As Short
            Dim nPortId As Short

            Dim nCircuit As Short

            nStationId = arrTaskData(i, nFirstCol)
            Dim strExt As String = arrTaskData(i, nFirstCol + 1)
            ' The id returned by AddDevices.Add, not nStationId from the array, is the key used
            ' for every row added below for this station.
            nNewKeysetId = objAddDev.Add(dbDatabase, nStationId, nDeviceType, strExt)

            'add a single line if the station is a single line type or add a voice board if it is
            'a digital or analog station type
            If nDeviceType <> DEVICE_TYPE_PHANTOM _
                And nDeviceType <> DEVICE_TYPE_IP_KEYSET _
                And nDeviceType <> DEVICE_TYPE_IP_SINGLE_LINE _
                And nDeviceType <> DEVICE_TYPE_IP_SOFTPHONE _
                And nDeviceType <> DEVICE_TYPE_ELDERIX_IP_ENDPOINT _
                And nDeviceType <> DEVICE_TYPE_UCA_SOFTPHONE Then
                ' Board, port and circuit are read only for types not in the exclusion list above,
                ' so rows for phantom and IP types need just the first two columns. nBoardId set
                ' here is also used further down for the single-line board-type lookup.
                nBoardId = arrTaskData(i, nFirstCol + 2)
                nPortId = arrTaskData(i, nFirstCol + 3)
                nCircuit = arrTaskData(i, nFirstCol + 4)
                objAddSL.Add(dbDatabase, nNewKeysetId, nBoardId, nPortId, nCircuit)
            End If


            ' The Stations and StationsVolatile rows are added for every type before the
            ' type-specific tables.
            objAddStn.Add(dbDatabase, nNewKeysetId, nDeviceType)
            objAddStnVol.Add(dbDatabase, "StationsVolatile", nNewKeysetId)
            ' Keyset-style types get a Keysets row, programmable keys with True, and membership in
            ' the keyset auto list read before the loop.
            If nDeviceType = DEVICE_TYPE_KEYSET Or nDeviceType = DEVICE_TYPE_IP_KEYSET _
                Or nDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Or nDeviceType = DEVICE_TYPE_IP_SOFTPHONE _
                Or nDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT Then
                objAddKeyset.Add(dbDatabase, "Keysets", nNewKeysetId)
                objAddSPK.AddAll(True, nNewKeysetId)
                objAddAuto.Add(dbDatabase, "UserExtensionListExtensions", nAutoKeysetId, nNewKeysetId)
                If nDeviceType = DEVICE_TYPE_IP_SOFTPHONE Then
                    Dim strSQL As String
                    ' These UPDATEs only change something because the Keysets row was added just
                    ' above; without it they would match no rows. The softphone ends with
                    ' handsfree_flag off and both key map ids at 0.
                    strSQL = "UPDATE Keysets SET [handsfree_flag] = no"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [keyset_key_map_id] = 0"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                    strSQL = "UPDATE Keysets SET [alternate_keyset_key_map_id] = 0"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                ElseIf nDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT Or nDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
                    Dim strSQL As String
                    ' Endpoint and UCA softphone types get the same fixed volume values that the
                    ' conversion routines below write, so added and converted endpoints carry
                    ' identical settings.
                    strSQL = "UPDATE Keysets SET [ic_volume] = 2052"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [co_volume] = 2052"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [background_volume] = 2056"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [tone_volume] = 2052"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [headset_ic_volume] = 4"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [headset_co_volume] = 4"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)

                    strSQL = "UPDATE Keysets SET [headset_tone_volume] = 4"
                    strSQL = strSQL & " WHERE [device_id] = " & nNewKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If
            ElseIf nDeviceType = DEVICE_TYPE_SIP_KEYSET Then
                ' A SIP keyset also gets a SIPKeyset row, added through the object named
                ' objAddSingleline.
                objAddKeyset.Add(dbDatabase, "Keysets", nNewKeysetId)
                objAddSingleline.Add(dbDatabase, "SIPKeyset", nNewKeysetId)
                objAddSPK.AddAll(True, nNewKeysetId)
                objAddAuto.Add(dbDatabase, "UserExtensionListExtensions", nAutoKeysetId, nNewKeysetId)
            ElseIf nDeviceType = DEVICE_TYPE_SINGLE_LINE Or nDeviceType = DEVICE_TYPE_IP_SINGLE_LINE Then
                ' Single-line types get a SingleLines row, added through objAddBCh, and
                ' programmable keys with False.
                objAddBCh.Add(dbDatabase, "SingleLines", nNewKeysetId)
                objAddSPK.AddAll(False, nNewKeysetId)
            ElseIf nDeviceType = DEVICE_TYPE_PHANTOM Then
                ' A phantom gets a Keysets row and programmable keys, but no physical device row
                ' and no keyset auto-list membership.
                objAddKeyset.Add(dbDatabase, "Keysets", nNewKeysetId)
                objAddSPK.AddAll(True, nNewKeysetId)
            ElseIf nDeviceType = DEVICE_TYPE_BCHANNEL_STATION Then
                ' A B-channel station is written to BChannelStations here; the earlier branch that
                ' reads the keyset auto list did nothing for this type.
                objAddGen.Add(dbDatabase, "BChannelStations", nNewKeysetId)
                objAddSPK.AddAll(False, nNewKeysetId)
            End If
            ' IP and SIP types get their IP station record with an empty MAC string;
            ' ConvertToIPStations calls the same method with a real MAC.
            If nDeviceType = DEVICE_TYPE_IP_KEYSET _
                Or nDeviceType = DEVICE_TYPE_IP_SINGLE_LINE _
                Or nDeviceType = DEVICE_TYPE_SIP_KEYSET _
                Or nDeviceType = DEVICE_TYPE_IP_SOFTPHONE _
                Or nDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT _
                Or nDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
                'add the new ip station record
                objAddStn.AddIPStation(dbDatabase, nNewKeysetId, "", nDeviceType)
            End If

            ' A plain keyset has the value 3 written to Stations.system_echo_config_id.
            If nDeviceType = DEVICE_TYPE_KEYSET Then
                Dim nLanguageType As Byte
                nLanguageType = 3
                Dim strSQL As String
                strSQL = "UPDATE Stations SET Stations.system_echo_config_id = " & nLanguageType
                strSQL = strSQL & " WHERE Stations.device_id = " & nNewKeysetId
                dbDatabase.Execute(strSQL)
            End If

            ' For a single line the board's type_id is fetched through the parameterised
            ' QueryBoardType using this row's board column. A board of type 1007 gets 3 in
            ' SingleLines.dual_t1_config_id; any other board type gets 3 in
            ' Stations.system_echo_config_id, the same as a plain keyset.
            If nDeviceType = DEVICE_TYPE_SINGLE_LINE Then
                Dim qryQueryDef As Microsoft.Office.Interop.Access.Dao.QueryDef
                qryQueryDef = dbDatabase.QueryDefs("QueryBoardType")
                qryQueryDef.Parameters(0).Value = nBoardId
                rstQuery = qryQueryDef.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                Dim nBoardType As Short
                nBoardType = rstQuery.Fields("type_id").Value
                rstQuery.Close()
                If nBoardType = 1007 Then
                    Dim nLanguageType As Byte
                    nLanguageType = 3
                    Dim strSQL As String
                    strSQL = "UPDATE SingleLines SET SingleLines.dual_t1_config_id = " & nLanguageType
                    strSQL = strSQL & " WHERE SingleLines.device_id = " & nNewKeysetId
                    dbDatabase.Execute(strSQL)
                Else
                    Dim nLanguageType As Byte
                    nLanguageType = 3
                    Dim strSQL As String
                    strSQL = "UPDATE Stations SET Stations.system_echo_config_id = " & nLanguageType
                    strSQL = strSQL & " WHERE Stations.device_id = " & nNewKeysetId
                    dbDatabase.Execute(strSQL)
                End If
            End If

            ' Every station gets a StationForwardInformation row regardless of type.
            objAddFPath.Add(dbDatabase, "StationForwardInformation", nNewKeysetId)

            'add all the speed dial numbers and update the new device id
            objAddAuto.Add(dbDatabase, "UserExtensionListExtensions", nAutoId, nNewKeysetId)
            ' Keyset-style and SIP stations have now joined two auto lists, the keyset list and
            ' the station list. The speed-dial loop adds entries 1 through the count read from
            ' QueryMetaDatabase; for example, a count of 3 creates entries 1, 2 and 3, and a count
            ' of 0 creates none.
            Dim nNumSpeeds As Short
            For nNumSpeeds = 1 To nNumSpeedDialEntries
                objAddFwd.Add(dbDatabase, "StationSpeedDialNumbers", nNewKeysetId, nNumSpeeds)
            Next
        Next i
        'clean up resources
        objAddDev = Nothing
        ' Only references are released here; the recordsets opened above were already closed right
        ' after they were read.
        objAddSL = Nothing
        objAddStn = Nothing
        objAddSPK = Nothing
        objAddKeyset = Nothing
        objAddSingleline = Nothing
        objAddBCh = Nothing
        objAddGen = Nothing
        objAddFwd = Nothing
        rstQuery = Nothing
    End Sub

    ''' <summary>
    ''' arrTaskData is one-dimensional: element 0 holds device ids, element 1 extensions, and
    ''' element 2 either the new values for a rename or an object reference. Nothing in element 2
    ''' gives VarType vbObject and selects deletion; ConvertPhonesToPhantoms relies on this by
    ''' passing Nothing there.
    ''' </summary>
    Private Sub Change_QueryStations(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
        If VarType(arrTaskData(2)) <> vbObject Then
            ' Rename path: the device ids and new values update the extensions, then the old and
            ' new values update the mailbox links.
            Call ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
            Call ChangeAssociatedMailboxExtensions(dbDatabase, arrTaskData(1), arrTaskData(2))
        Else
            ' Delete path: the ids in element 0 are removed from thirteen station-related tables,
            ' then the extension-based links and mailbox flags are cleared, and CleanDatabase is
            ' run with mode 1.
            Call Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "Stations", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "PhysicalDevices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "Keysets", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "SingleLines", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "BChannelStations", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationForwardingPaths", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationProgrammableKeys", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationSpeedDialNumbers", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationForwardInformation", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "IPDevices", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "IPNetworkConfigurations", arrTaskData(0))
            Call Del_GenericTable(dbDatabase, "StationsVolatile", arrTaskData(0))
            Call DeleteAssociatedExtensionIDs(dbDatabase, arrTaskData(1))
            Call RemoveAssociatedMailboxFlags(dbDatabase, arrTaskData(1))
            Call CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub

    ''' <summary>
    ''' Each row of arrTaskData holds a device id, its current device type and a MAC string, and the
    ''' loop starts at 0. A keyset becomes an IP keyset, an IP softphone keeps its type, and every
    ''' other type becomes an IP single line.
    ''' </summary>
    Private Sub ConvertToIPStations(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
        Dim objIPAdd As New AddStations
        objIPAdd.Init(dbDatabase)

        Dim i As Short
        Dim nKeysetId As Integer
        Dim strSQL As String
        Dim nNewDeviceType As Short
        Dim strMACAddr As String
        For i = 0 To UBound(arrTaskData)
            nKeysetId = arrTaskData(i, 0)
            nNewDeviceType = arrTaskData(i, 1)
            If nNewDeviceType = DEVICE_TYPE_KEYSET Then
                nNewDeviceType = DEVICE_TYPE_IP_KEYSET
            ElseIf nNewDeviceType = DEVICE_TYPE_IP_SOFTPHONE Then
                nNewDeviceType = DEVICE_TYPE_IP_SOFTPHONE
            Else
                nNewDeviceType = DEVICE_TYPE_IP_SINGLE_LINE
            End If

            ' The Devices type is changed before AddIPStation receives the new type and the
            ' caller's MAC for this device.
            strMACAddr = arrTaskData(i, 2)
            strSQL = "UPDATE Devices SET [device_type] = " & nNewDeviceType & " WHERE [device_id] = " & nKeysetId & ";"
            dbDatabase.Execute(strSQL)
            objIPAdd.AddIPStation(dbDatabase, nKeysetId, strMACAddr, nNewDeviceType)

            ' The port is derived from the row position, so rows 0, 1 and 2 are given ports 2, 3
            ' and 4.
            strSQL = "UPDATE PhysicalDevices SET [port] = " & i + 2 & " WHERE [device_id] = " & nKeysetId & ";"
            dbDatabase.Execute(strSQL)
        Next i

    End Sub

    ''' <summary>
    ''' Only rows whose current type is DEVICE_TYPE_IP_KEYSET are converted; rows of any other type
    ''' are skipped without error. Since the device already has IP rows, they are updated in place
    ''' rather than added.
    ''' </summary>
    Private Sub ConvertToElderixIPEndpoints(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
        Dim objIPAdd As New AddStations
        objIPAdd.Init(dbDatabase)

        Dim i As Short
        Dim nKeysetId As Integer
        Dim strSQL As String
        Dim nNewDeviceType As Short
        Dim strMACAddr As String
        For i = 0 To UBound(arrTaskData)
            nKeysetId = arrTaskData(i, 0)
            nNewDeviceType = arrTaskData(i, 1)
            If nNewDeviceType = DEVICE_TYPE_IP_KEYSET Then
                nNewDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT

                strMACAddr = arrTaskData(i, 2)

                ' The type is changed first, then both key map ids are set to 1.
                strSQL = "UPDATE Devices SET [device_type] = " & nNewDeviceType & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [keyset_key_map_id] = 1 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)
                strSQL = "UPDATE Keysets SET [alternate_keyset_key_map_id] = 1 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                ' Any double quote in the MAC is doubled so the value stays inside the SQL string
                ' literal; for example, a"b is written as "a""b".
                strSQL = "UPDATE IPNetworkConfigurations SET [device_mac_address] = """ & Replace(strMACAddr, """", """""") & """ WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)
                ' The receive port 50100 and NAT type 0 are the same values that
                ' ConvertDigitalToElderixIPEndpoints puts in the rows it creates.
                strSQL = "UPDATE IPNetworkConfigurations SET [audio_stream_receive_port] = 50100 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE IPDevices SET [remote_server_nat_type] = 0 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                ' These volume values match the ones Add_QueryStations writes for newly added
                ' endpoints.
                strSQL = "UPDATE Keysets SET [ic_volume] = 2052"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [co_volume] = 2052"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [background_volume] = 2056"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [tone_volume] = 2052"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [headset_ic_volume] = 4"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [headset_co_volume] = 4"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [headset_tone_volume] = 4"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                ' The three display settings are written in a single UPDATE.
                strSQL = "UPDATE Keysets SET [elderix_endpoint_brightness_level] = 2, [elderix_screen_saver_timeout] = 5, [elderix_screen_saver_enabled] = False"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)
                'Reset the attached_device_type_id if it was set
                Dim rstQuery As DAO.Recordset
                ' If the station has no Keysets row, nTypeDevice stays 0 and nothing is reset. At
                ' this point nNewDeviceType already holds DEVICE_TYPE_ELDERIX_IP_ENDPOINT, so the
                ' reset happens when the stored value is 3.
                Dim strSQLStatement As String
                strSQLStatement = "SELECT * FROM Keysets WHERE [device_id] = " & nKeysetId & ";"
                rstQuery = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)
                Dim nTypeDevice As Short
                nTypeDevice = 0
                If Not rstQuery.EOF Then
                    nTypeDevice = rstQuery.Fields("attached_device_type_id").Value
                End If
                rstQuery.Close()
                If (nNewDeviceType = DEVICE_TYPE_IP_KEYSET And nTypeDevice = 1) _
                    Or (nNewDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT And nTypeDevice = 3) Then
                    strSQL = "UPDATE Keysets SET [attached_device_type_id] = 0"
                    strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If
                ' The defaults 0 and 1 apply when no Stations row exists, and since neither equals
                ' 4 no update follows. A primary language of 4 is replaced with 0 and a secondary
                ' language of 4 with 1.
                Dim strSQLName As String
                strSQLName = "SELECT * FROM Stations WHERE [device_id] = " & nKeysetId & ";"
                Dim bPrimLang As Byte
                bPrimLang = 0
                Dim bSecLang As Byte
                bSecLang = 1
                rstQuery = dbDatabase.OpenRecordset(strSQLName, DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not rstQuery.EOF Then
                    bPrimLang = rstQuery.Fields("language_type_id").Value
                    bSecLang = rstQuery.Fields("secondary_language_type_id").Value
                End If
                rstQuery.Close()
                If bPrimLang = 4 Then
                    strSQL = "UPDATE Stations SET [language_type_id] = 0"
                    strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If
                If bSecLang = 4 Then
                    strSQL = "UPDATE Stations SET [secondary_language_type_id] = 1"
                    strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' The first pass deletes the PhysicalDevices rows and one auto-list membership for every row
    ''' in arrTaskData. The second pass converts only rows whose current type is DEVICE_TYPE_KEYSET.
    ''' Rows skipped by the second pass have still lost their physical and list rows.
    ''' </summary>
    Private Sub ConvertDigitalToElderixIPEndpoints(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
        Dim objIPAdd As New AddStations
        objIPAdd.Init(dbDatabase)

        Dim i As Short
        Dim nKeysetId As Integer
        Dim strSQL As String
        Dim nNewDeviceType As Short
        Dim strMACAddr As String
        Dim nNumEntries As Short
        ' UBound gives the last row index, so with three rows nNumEntries is 2 and each array
        ' below has indexes 0 to 2.
        nNumEntries = UBound(arrTaskData)
        Dim varPhysDevId(nNumEntries) As Object
        Dim varPhysAddrInfo As Object = New Object(nNumEntries) {}
        ' Column 0 of each pair holds a list device id and column 1 the station id; both pairs and
        ' the id list go to Del_GenericTable.
        Dim varNatIdX(nNumEntries, 1) As Integer

        Dim rstNetwork As DAO.Recordset
        Dim rstIP As DAO.Recordset
        Dim rstDefaultGroup As DAO.Recordset

        Dim rstIPPhys As DAO.Recordset
        Dim strSQLFilter As String
        ' The record pointer is never moved in the loop below, so every pair gets the device_id of
        ' the first Devices row of type 131. If no such row exists, reading the field fails and
        ' DoTask receives the error before anything is deleted.
        strSQLFilter = "SELECT * FROM Devices WHERE [device_type] = " & 131 & ";"
        rstIPPhys = dbDatabase.OpenRecordset(strSQLFilter, DAO.RecordsetTypeEnum.dbOpenDynaset)

        For i = 0 To nNumEntries
            varPhysAddrInfo(i) = arrTaskData(i, 0)
            varNatIdX(i, 0) = rstIPPhys.Fields("device_id").Value
            varNatIdX(i, 1) = arrTaskData(i, 0)
        Next
        rstIPPhys.Close()

        Call Del_GenericTable(dbDatabase, "PhysicalDevices", varPhysAddrInfo)
        Call Del_GenericTable(dbDatabase, "UserExtensionListExtensions", varNatIdX)

        For i = 0 To nNumEntries
            nKeysetId = arrTaskData(i, 0)
            varPhysDevId(i) = arrTaskData(i, 0)
            nNewDeviceType = arrTaskData(i, 1)
            ' Type 119 becomes 1058. Unlike ConvertToElderixIPEndpoints, new
            ' IPNetworkConfigurations and IPDevices rows are added here instead of updated.
            If nNewDeviceType = DEVICE_TYPE_KEYSET Then
                nNewDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT
                strMACAddr = arrTaskData(i, 2)

                strSQL = "UPDATE Devices SET [device_type] = " & nNewDeviceType & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [keyset_key_map_id] = 1 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)
                strSQL = "UPDATE Keysets SET [alternate_keyset_key_map_id] = 1 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                ' Both tables are opened append-only as table recordsets, so new rows are written
                ' with AddNew/Update instead of updating existing rows as
                ' ConvertToElderixIPEndpoints does.
                rstIP = dbDatabase.OpenRecordset("IPDevices", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly) 'adds device record
                rstNetwork = dbDatabase.OpenRecordset("IPNetworkConfigurations", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly) 'adds a new records the table does not maintian it's keys
                With rstNetwork
                    ' The MAC is assigned as a field value, so it needs no quote doubling here.
                    .AddNew()
                    .Fields("device_id").Value = nKeysetId
                    .Fields("device_mac_address").Value = strMACAddr
                    .Fields("audio_stream_receive_port").Value = 50100
                    If nNewDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT _
                        Or nNewDeviceType = DEVICE_TYPE_UCA_SOFTPHONE Then
                        .Fields("audio_stream_receive_port").Value = 50100
                    End If
                    .Update()
                End With
                rstNetwork.Close()
                ' The first row of QueryDefaultNetworkGroup supplies network_group_device_id; if
                ' the query returns no row, reading the field raises an error that DoTask catches.
                rstDefaultGroup = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", DAO.RecordsetTypeEnum.dbOpenForwardOnly)
                With rstIP
                    .AddNew()
                    .Fields("device_id").Value = nKeysetId
                    .Fields("network_group_device_id").Value = rstDefaultGroup.Fields("device_id").Value
                    .Fields("remote_server_nat_type").Value = 0
                    .Update()
                End With
                rstIP.Close()
                rstDefaultGroup.Close()


                ' The volume and display settings below match those used for added and converted
                ' endpoints.
                strSQL = "UPDATE Keysets SET [ic_volume] = 2052"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [co_volume] = 2052"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [background_volume] = 2056"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [tone_volume] = 2052"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [headset_ic_volume] = 4"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [headset_co_volume] = 4"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [headset_tone_volume] = 4"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [elderix_endpoint_brightness_level] = 2, [elderix_screen_saver_timeout] = 5, [elderix_screen_saver_enabled] = False"
                strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                'Reset the attached_device_type_id if it was set
                Dim rstQuery As DAO.Recordset
                ' The same attached-device reset as in ConvertToElderixIPEndpoints: nNewDeviceType
                ' already holds the endpoint type here, so the reset happens when the stored value
                ' is 3.
                Dim strSQLStatement As String
                strSQLStatement = "SELECT * FROM Keysets WHERE [device_id] = " & nKeysetId & ";"
                rstQuery = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)
                Dim nTypeDevice As Short
                nTypeDevice = 0
                If Not rstQuery.EOF Then
                    nTypeDevice = rstQuery.Fields("attached_device_type_id").Value
                End If
                rstQuery.Close()
                If (nNewDeviceType = DEVICE_TYPE_IP_KEYSET And nTypeDevice = 1) _
                    Or (nNewDeviceType = DEVICE_TYPE_ELDERIX_IP_ENDPOINT And nTypeDevice = 3) Then
                    strSQL = "UPDATE Keysets SET [attached_device_type_id] = 0"
                    strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If

                ' The same language reset as in the other conversion: a stored 4 becomes 0 for the
                ' primary language and 1 for the secondary, and a missing Stations row changes
                ' nothing.
                Dim strSQLName As String
                strSQLName = "SELECT * FROM Stations WHERE [device_id] = " & nKeysetId & ";"
                Dim bPrimLang As Byte
                bPrimLang = 0
                Dim bSecLang As Byte
                bSecLang = 1
                rstQuery = dbDatabase.OpenRecordset(strSQLName, DAO.RecordsetTypeEnum.dbOpenDynaset)
                If Not rstQuery.EOF Then
                    bPrimLang = rstQuery.Fields("language_type_id").Value
                    bSecLang = rstQuery.Fields("secondary_language_type_id").Value
                End If
                rstQuery.Close()
                If bPrimLang = 4 Then
                    strSQL = "UPDATE Stations SET [language_type_id] = 0"
                    strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If
                If bSecLang = 4 Then
                    strSQL = "UPDATE Stations SET [secondary_language_type_id] = 1"
                    strSQL = strSQL & " WHERE [device_id] = " & nKeysetId & ";"
                    dbDatabase.Execute(strSQL)
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Each row of arrTaskData holds a station id, its current device type and a phantom id. A
    ''' phantom id of 0 converts the station itself to type 850 in place. Any other value swaps the
    ''' station's settings and child rows with that existing phantom's.
    ''' </summary>
    Private Sub ConvertPhonesToPhantoms(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)
        Dim objPhantmAdd As New AddStations
        objPhantmAdd.Init(dbDatabase)

        Dim i As Short
        Dim nKeysetId As Integer
        Dim strSQL As String
        Dim nPhantomId As Integer
        Dim nTypeDevice As Short
        For i = 0 To UBound(arrTaskData)
            nKeysetId = arrTaskData(i, 0)
            nTypeDevice = arrTaskData(i, 1)
            nPhantomId = arrTaskData(i, 2)

            If nPhantomId = 0 Then
                'this is a new phantom SUPER
                strSQL = "UPDATE Devices SET [device_type] = " & 850 & " WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Keysets SET [keyset_key_map_id] = 1 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)
                strSQL = "UPDATE Keysets SET [alternate_keyset_key_map_id] = 1 WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                strSQL = "UPDATE Stations SET [hot_desk_user_enable_flag] = True WHERE [device_id] = " & nKeysetId & ";"
                dbDatabase.Execute(strSQL)

                'AutoExtensionlist need to be changed now.
                Dim rstQuery As DAO.Recordset
                Dim strSQLStatement As String
                ' The auto list is found by its extension value. If no device has that extension,
                ' reading device_id fails and the error reaches DoTask after the updates above
                ' have been executed.
                strSQLStatement = "SELECT device_id FROM Devices WHERE [extension] = """ & "PP052" & """;"
                rstQuery = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)
                Dim nAutoExtensionListId As Integer
                nAutoExtensionListId = rstQuery.Fields("device_id").Value
                rstQuery.Close()

                'Remove the association with the auto extension list
                strSQL = "DELETE FROM UserExtensionListExtensions WHERE [user_extension_list_id] = " & nAutoExtensionListId & " AND [device_id] = " & nKeysetId & ";"
                ' Only this station's membership in that one list is deleted; its memberships in
                ' other lists are left as they are.
                dbDatabase.Execute(strSQL)

                ' For the four listed types the IP configuration and IP device rows are deleted.
                ' Type 119 instead has its physical line handled below, and other types keep their
                ' rows.
                If nTypeDevice = 741 _
                    Or nTypeDevice = 890 Or nTypeDevice = 1058 _
                    Or nTypeDevice = 1228 Then
                    ' The bound 1 gives two elements; only index 0 is set, and index 1 keeps the
                    ' value 0.
                    Dim nIPIds(1) As Integer
                    nIPIds(0) = nKeysetId
                    Call Del_GenericTable(dbDatabase, "IPNetworkConfigurations", nIPIds)
                    Call Del_GenericTable(dbDatabase, "IPDevices", nIPIds)
                ElseIf nTypeDevice = 119 Then
                    Dim nBoardId As Integer
                    Dim nPort As Integer

                    Dim rstLineQuery As DAO.Recordset
                    Dim strSQLStmnt As String

                    Dim nPhysDevCount As Integer
                    ' The station's board and port come from its own PhysicalDevices row, which
                    ' must exist or the field read fails.
                    strSQLStmnt = "SELECT * FROM PhysicalDevices WHERE [device_id] = " & nKeysetId & ";"
                    rstLineQuery = dbDatabase.OpenRecordset(strSQLStmnt, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    nBoardId = rstLineQuery.Fields("board_id").Value
                    nPort = rstLineQuery.Fields("port").Value
                    rstLineQuery.Close()

                    ' Among all devices on the same board and port, the one on circuit 2 is looked
                    ' for; for example, a station on board 5 port 3 circuit 1 finds a device on
                    ' board 5 port 3 circuit 2 if there is one.
                    strSQLStmnt = "SELECT * FROM PhysicalDevices WHERE [board_id] = " & nBoardId & " AND [port] = " & nPort & ";"
                    rstLineQuery = dbDatabase.OpenRecordset(strSQLStmnt, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    rstLineQuery.FindFirst("[circuit] = 2")
                    If Not (rstLineQuery.NoMatch) Then
                        nPhysDevCount = rstLineQuery.Fields("device_id").Value
                        Dim strSQLPhantom As String
                        Dim rstPhantom As Microsoft.Office.Interop.Access.Dao.Recordset
                        strSQLPhantom = "SELECT extension FROM Devices WHERE [device_id] = " & nPhysDevCount & ";"
                        rstPhantom = dbDatabase.OpenRecordset(strSQLPhantom, DAO.RecordsetTypeEnum.dbOpenDynaset)
                        Dim strExtension As String
                        strExtension = rstPhantom.Fields("extension").Value
                        rstPhantom.Close()

                        ' The request is packed in the shape Change_QueryStations expects: a
                        ' one-element id array, a one-element extension array, and Nothing in
                        ' element 2 so that VarType sees vbObject and the found device is deleted
                        ' from all station tables.
                        Dim varNewTaskPtr(2) As Object
                        Dim arrCallersData(0) As Microsoft.VisualBasic.VariantType
                        Dim arrDevIds(0) As Microsoft.VisualBasic.VariantType

                        arrCallersData(0) = nPhysDevCount
                        arrDevIds(0) = strExtension
                        varNewTaskPtr(0) = arrCallersData
                        varNewTaskPtr(1) = arrDevIds
                        varNewTaskPtr(2) = Nothing

                        Call Change_QueryStations(dbDatabase, varNewTaskPtr)
                    End If
                    rstLineQuery.Close()
                    ' The converted station's own PhysicalDevices row is removed whether or not a
                    ' circuit 2 device was found.
                    Dim nPhysIds(1) As Integer
                    nPhysIds(0) = nKeysetId
                    Call Del_GenericTable(dbDatabase, "PhysicalDevices", nPhysIds)
                End If
            Else
                'Phantom switching
                Dim rstNetwork As Microsoft.Office.Interop.Access.Dao.Recordset
                ' Six dynasets are opened, one Stations, Keysets and Devices row for each of the
                ' two ids. By content, rstKeysetId holds the phantom's Stations row, rstDeviceId
                ' its Keysets row and rstNetwork its Devices row.
                Dim rstKeyset As Microsoft.Office.Interop.Access.Dao.Recordset
                Dim rstDevice As Microsoft.Office.Interop.Access.Dao.Recordset
                Dim rstStations As Microsoft.Office.Interop.Access.Dao.Recordset
                Dim rstKeysetId As Microsoft.Office.Interop.Access.Dao.Recordset
                Dim rstDeviceId As Microsoft.Office.Interop.Access.Dao.Recordset
                Dim strSQLStatement As String
                ' On any failure the Catch closes whatever was opened and rethrows to DoTask.
                ' Because no Update has run by then, none of the pending field changes on these
                ' six records are saved.
                Try

                    strSQLStatement = "SELECT * FROM Stations WHERE [device_id] = " & nKeysetId & ";"
                    rstStations = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    strSQLStatement = "SELECT * FROM Keysets WHERE [device_id] = " & nKeysetId & ";"
                    rstKeyset = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    strSQLStatement = "SELECT * FROM Devices WHERE [device_id] = " & nKeysetId & ";"
                    rstDevice = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    strSQLStatement = "SELECT * FROM Stations WHERE [device_id] = " & nPhantomId & ";"
                    rstKeysetId = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    strSQLStatement = "SELECT * FROM Keysets WHERE [device_id] = " & nPhantomId & ";"
                    rstDeviceId = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    strSQLStatement = "SELECT * FROM Devices WHERE [device_id] = " & nPhantomId & ";"
                    rstNetwork = dbDatabase.OpenRecordset(strSQLStatement, DAO.RecordsetTypeEnum.dbOpenDynaset)

                    ' All six records are put into edit mode before any swap. If any query
                    ' returned no row, Edit raises and the Catch runs before a value has been
                    ' changed.
                    rstNetwork.Edit()
                    rstKeysetId.Edit()
                    rstDeviceId.Edit()
                    rstDevice.Edit()
                    rstStations.Edit()
                    rstKeyset.Edit()

                    ' The identity fields of the two Devices rows are exchanged, so the extension
                    ' moves with the phantom.
                    Call SwapFields(rstNetwork, rstDevice, "extension")
                    Call SwapFields(rstNetwork, rstDevice, "username")
                    Call SwapFields(rstNetwork, rstDevice, "description")

                    ' The Stations settings are exchanged one field at a time; each named field
                    ' must exist in the Stations table or SwapFields raises.
                    Call SwapFields(rstKeysetId, rstStations, "language_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "account_code_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "standard_account_code_id")
                    Call SwapFields(rstKeysetId, rstStations, "redial_mode_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "hunt_group_remove_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "alternate_message_source_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "attendant_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "message_center_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "agent_help_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "voice_mail_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "transfer_recall_destination_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "record_a_call_application_id")
                    Call SwapFields(rstKeysetId, rstStations, "record_a_call_mailbox_id")
                    Call SwapFields(rstKeysetId, rstStations, "password")
                    Call SwapFields(rstKeysetId, rstStations, "forced_validated_flag")
                    Call SwapFields(rstKeysetId, rstStations, "system_forwarding_flag")
                    Call SwapFields(rstKeysetId, rstStations, "ring_ic_always_flag")
                    Call SwapFields(rstKeysetId, rstStations, "house_phone_flag")
                    Call SwapFields(rstKeysetId, rstStations, "attendant_flag")
                    Call SwapFields(rstKeysetId, rstStations, "immediate_ohva_transmit_flag")
                    Call SwapFields(rstKeysetId, rstStations, "ohva_receive_flag")
                    Call SwapFields(rstKeysetId, rstStations, "ohva_transmit_flag")
                    Call SwapFields(rstKeysetId, rstStations, "camp_on_to_ars_flag")
                    Call SwapFields(rstKeysetId, rstStations, "dnd_allowed_flag")
                    Call SwapFields(rstKeysetId, rstStations, "camp_on_indications_flag")
                    Call SwapFields(rstKeysetId, rstStations, "hunt_group_camp_on_flag")
                    Call SwapFields(rstKeysetId, rstStations, "standard_tone_frequency_flag")
                    Call SwapFields(rstKeysetId, rstStations, "different_alerting_cadences_flag")
                    Call SwapFields(rstKeysetId, rstStations, "different_ringback_cadences_flag")
                    Call SwapFields(rstKeysetId, rstStations, "rx_busy_instead_of_dnd_flag")
                    Call SwapFields(rstKeysetId, rstStations, "alternate_hold_timer_flag")
                    Call SwapFields(rstKeysetId, rstStations, "ddi_receive_busy_flag")
                    Call SwapFields(rstKeysetId, rstStations, "did_em_receive_busy_flag")
                    Call SwapFields(rstKeysetId, rstStations, "user_keyed_extension_flag")
                    Call SwapFields(rstKeysetId, rstStations, "user_keyed_mailbox_flag")
                    Call SwapFields(rstKeysetId, rstStations, "dnd_custom_message")
                    Call SwapFields(rstKeysetId, rstStations, "calling_party_number")
                    Call SwapFields(rstKeysetId, rstStations, "manual_forward_public_network_flag")
                    Call SwapFields(rstKeysetId, rstStations, "mailbox_node_id")
                    Call SwapFields(rstKeysetId, rstStations, "secondary_language_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "afc_camped_on_to_this_dev_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "afc_camped_on_to_this_dev_board_id")
                    Call SwapFields(rstKeysetId, rstStations, "afc_holding_for_this_dev_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "afc_holding_for_this_dev_board_id")
                    Call SwapFields(rstKeysetId, rstStations, "afc_ringing_this_dev_type_id")
                    Call SwapFields(rstKeysetId, rstStations, "afc_ringing_this_dev_board_id")
                    Call SwapFields(rstKeysetId, rstStations, "emergency_device_id")
                    Call SwapFields(rstKeysetId, rstStations, "audio_diagnostics_enable_flag")
                    Call SwapFields(rstKeysetId, rstStations, "propagate_original_cid_on_xfr")                ' 7.0
                    Call SwapFields(rstKeysetId, rstStations, "calling_party_name")                           ' 7.0
                    Call SwapFields(rstKeysetId, rstStations, "afc_camped_on_to_this_dev_fbmoh_id")           ' 7.0
                    Call SwapFields(rstKeysetId, rstStations, "afc_holding_for_this_dev_fbmoh_id")              '7.0
                    Call SwapFields(rstKeysetId, rstStations, "afc_ringing_this_dev_fbmoh_id")                 ' 7.0
                    Call SwapFields(rstKeysetId, rstStations, "door_relay_control_flag")                       ' 7.0
                    Call SwapFields(rstKeysetId, rstStations, "remote_configuration_access_flag")              ' 7.0
                    Call SwapFields(rstKeysetId, rstStations, "generic_station_message_waiting")               ' 8.0
                    Call SwapFields(rstKeysetId, rstStations, "external_pbx_enable_flag")                    ' 9.0
                    Call SwapFields(rstKeysetId, rstStations, "user_main_extension_id")                       'Hot Desking
                    Call SwapFields(rstKeysetId, rstStations, "dnd_canned_message")   'Internal DND Message

                    ' The Keysets settings, including the version fields and call data log
                    ' settings, are exchanged the same way between the two Keysets rows.
                    Call SwapFields(rstDeviceId, rstKeyset, "data_port_device_id")
                    Call SwapFields(rstDeviceId, rstKeyset, "keyset_key_map_id")
                    Call SwapFields(rstDeviceId, rstKeyset, "alternate_keyset_key_map_id")
                    Call SwapFields(rstDeviceId, rstKeyset, "dss_key_map_id")
                    Call SwapFields(rstDeviceId, rstKeyset, "attached_device_baud_rate_id")
                    Call SwapFields(rstDeviceId, rstKeyset, "auto_ic_answer_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "auto_co_answer_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "headset_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "handsfree_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "administrator_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "co_ic_reseize_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "alternate_key_map_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "outside_call_priority_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "headset_connect_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "alternate_transient_display_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "all_transient_displays_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "transient_call_indication_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "page_mode_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "expanded_co_call_info_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "dnd_override_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "send_alert_burst_to_keyset_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "show_record_a_call_display_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "transfer_to_connect_allowed_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "display_outside_party_name_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "background_music_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "information_display_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "menu_display_flag")
                    Call SwapFields(rstDeviceId, rstKeyset, "ring_tone")

                    Call SwapFields(rstDeviceId, rstKeyset, "major_version")
                    Call SwapFields(rstDeviceId, rstKeyset, "minor_version")
                    Call SwapFields(rstDeviceId, rstKeyset, "auxiliary_version")

                    ' Support for station call data logs
                    Call SwapFields(rstDeviceId, rstKeyset, "call_data_logs_enabled")                       ' 8.0
                    Call SwapFields(rstDeviceId, rstKeyset, "allow_duplicate_call_data_entries")            ' 8.0
                    Call SwapFields(rstDeviceId, rstKeyset, "call_data_num_log_entries")
                    Call SwapFields(rstDeviceId, rstKeyset, "application_profile_id")
                    Call SwapFields(rstDeviceId, rstKeyset, "display_missed_calls_on_phone")

                    'The requested changes for Hot Desk Destination must be done after the swap
                    'since they modify values used above.
                    rstStations.Fields("hot_desk_destination_enable_flag").Value = True
                    ' After the swap, the original station's Stations row becomes the hot desk
                    ' destination and the phantom's row becomes the hot desk user.
                    ' outgoing_device_id is copied one way from the station to the phantom, not
                    ' swapped.
                    rstKeysetId.Fields("hot_desk_user_enable_flag").Value = True
                    ' OutgoingDeviceID
                    rstKeysetId.Fields("outgoing_device_id").Value = rstStations.Fields("outgoing_device_id").Value

                    ' The values are read after the swap. For example, with a station on extension
                    ' 100 and a phantom on 200, the station's row now has extension 200, so its
                    ' description becomes "HD Convert 100" and its username "BASE 200".
                    rstDevice.Fields("description").Value = "HD Convert " & rstNetwork.Fields("extension").Value
                    rstDevice.Fields("username").Value = "BASE " & rstDevice.Fields("extension").Value
                    ' The Update calls write the pending changes of all six records; Close follows
                    ' only after all of them succeeded.
                    rstNetwork.Update()
                    rstKeysetId.Update()
                    rstDeviceId.Update()
                    rstDevice.Update()
                    rstStations.Update()
                    rstKeyset.Update()
                    rstNetwork.Close()
                    rstKeysetId.Close()
                    rstDeviceId.Close()
                    rstDevice.Close()
                    rstStations.Close()
                    rstKeyset.Close()
                Catch
                    CloseRecordset(rstNetwork)
                    CloseRecordset(rstKeysetId)
                    CloseRecordset(rstDeviceId)
                    CloseRecordset(rstDevice)
                    CloseRecordset(rstStations)
                    CloseRecordset(rstKeyset)
                    Throw
                End Try

                'Swap Stations Forward info etc.
                Call SwapReferences(dbDatabase, nKeysetId, nPhantomId, 1)
                ' Runs only when the Try finished without error. SwapReferences with mode 1 and
                ' then SwapIDs on four child tables exchange the device ids of the dependent rows,
                ' so the keys, speed dials and forwarding data move together with the swapped
                ' settings.
                Dim strTable As String
                strTable = "StationProgrammableKeys"
                Call SwapIDs(dbDatabase, strTable, nKeysetId, nPhantomId)
                strTable = "StationSpeedDialNumbers"
                Call SwapIDs(dbDatabase, strTable, nKeysetId, nPhantomId)
                strTable = "StationForwardInformation"
                Call SwapIDs(dbDatabase, strTable, nKeysetId, nPhantomId)
                strTable = "StationForwardingPaths"
                Call SwapIDs(dbDatabase, strTable, nKeysetId, nPhantomId)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Exchanges one field between the current records of two recordsets through a temporary value;
    ''' for example, 5 and 7 become 7 and 5. Both recordsets must already be in Edit or AddNew mode,
    ''' and the change is kept only once the caller calls Update.
    ''' </summary>
    Public Sub SwapFields(ByRef recordSet1 As Microsoft.Office.Interop.Access.Dao.Recordset, ByRef recordSet2 As Microsoft.Office.Interop.Access.Dao.Recordset, ByVal fieldName As String)
        Dim oldvalue As Object
        oldvalue = recordSet1.Fields(fieldName).Value
        recordSet1.Fields(fieldName).Value = recordSet2.Fields(fieldName).Value
        recordSet2.Fields(fieldName).Value = oldvalue
    End Sub

    ''' <summary>
    ''' Skips a Nothing reference and ignores any error from Close. When it is called from a Catch
    ''' block, the exception that is rethrown is therefore still the original one.
    ''' </summary>
    Private Sub CloseRecordset(ByVal rst As Microsoft.Office.Interop.Access.Dao.Recordset)
        If rst Is Nothing Then Exit Sub
        Try
            rst.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Exchanges the device_id of all rows in strTable between nID1 and nID2, using a temporary id
    ''' one above the table's current maximum. For example, with ids 10 and 20 and a maximum of 25,
    ''' rows of 10 go to 26, rows of 20 go to 10, and rows of 26 go to 20. Moving 10 straight to 20
    ''' would mix the two sets of rows.
    ''' </summary>
    Public Sub SwapIDs(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef strTable As String, ByVal nID1 As Integer, ByVal nID2 As Integer)
        Dim rstSwap As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nTempID As Integer
        Dim strLoop As String
        nTempID = 1
        Dim strSQL As String
        ' When the table is empty, MAX returns Null and the temporary id stays 1.
        rstSwap = dbDatabase.OpenRecordset("SELECT MAX(device_id) AS max_id FROM " & strTable & ";", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenSnapshot)
        If Not IsDBNull(rstSwap.Fields("max_id").Value) Then nTempID = rstSwap.Fields("max_id").Value + 1
        rstSwap.Close()
        strSQL = "SELECT * FROM " & strTable & ";"
        rstSwap = dbDatabase.OpenRecordset(strSQL, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)

        strLoop = "device_id = " & nID1
        rstSwap.FindFirst(strLoop)
        ' FindNext searches onward from the record just edited, and each edited row no longer
        ' matches the criterion, so the loop ends once no row carries the id.
        While Not rstSwap.NoMatch
            rstSwap.Edit()
            rstSwap.Fields("device_id").Value = nTempID
            rstSwap.Update()
            rstSwap.FindNext(strLoop)
        End While

        strLoop = "device_id = " & nID2
        rstSwap.FindFirst(strLoop)
        While Not rstSwap.NoMatch
            rstSwap.Edit()
            rstSwap.Fields("device_id").Value = nID1
            rstSwap.Update()
            rstSwap.FindNext(strLoop)
        End While

        ' If nID1 equals nID2, the first pass moves every row to the temporary id, the second
        ' finds none, and this pass moves them back, so the table ends unchanged.
        strLoop = "device_id = " & nTempID
        rstSwap.FindFirst(strLoop)
        While Not rstSwap.NoMatch
            rstSwap.Edit()
            rstSwap.Fields("device_id").Value = nID2
            rstSwap.Update()
            rstSwap.FindNext(strLoop)
        End While

        rstSwap.Close()
    End Sub

End Class
