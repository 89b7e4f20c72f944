' Fills echo and dual-T1 configuration ids for stations and trunks in the target. The values are
' chosen by each device's folder type and port type, looked up per device in the QueryDevices
' query. Stations are processed first, then trunks; folder type 126 trunks also read the switch
' type through the QueryT1PrimaryRateBoards parameter query. Both passes together report a single
' progress step, matching NumOperations.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta2317
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.3.1.7"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 3
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 1
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 7
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Err_Handler
        Dim nDeviceID As Integer
        Dim nFolderType As Short
        Dim nPortType As Short
        Dim rsStation As Recordset
        Dim rsQd As Recordset
        Dim nDualTConfig As Byte
        Dim qDT As Microsoft.Office.Interop.Access.Dao.QueryDef
        Dim rsQdets As Recordset
        Dim nBoardID As Byte
        Dim nPort As Byte
        'Populate Stations DualT configurations
        rsStation = dbTgt.OpenRecordset("Stations")
        Dim rsTrunk As Recordset
        Dim nPortEnum As Byte
        Dim sq As String
        While Not rsStation.EOF
            Dim nStationConfig As Byte
            rsStation.Edit()
            nDeviceID = CInt(rsStation.Fields("device_id").Value)
            ' Assumes each device has a QueryDevices row. If none exists, reading folder_type
            ' raises an error that goes to Err_Handler.
            rsQd = dbTgt.OpenRecordset("SELECT * FROM [QueryDevices] WHERE [device_id] = " & CStr(nDeviceID))
            nFolderType = CShort(rsQd.Fields("folder_type").Value)
            ' A Null type_id means the device has no port. Port type, board and port then become
            ' 0, so no port-type-specific branch matches.
            If IsDBNull(rsQd.Fields("type_id").Value) Then
                nPortType = 0
                nBoardID = 0
                nPort = 0
            Else
                nPortType = CShort(rsQd.Fields("type_id").Value)
                nBoardID = CByte(rsQd.Fields("board_id").Value)
                nPort = CByte(rsQd.Fields("Port").Value)
            End If
            rsQd.Close()
            If nFolderType = 119 Then
                nStationConfig = 3
                rsStation.Fields("system_echo_config_id").Value = nStationConfig
            End If
            ' For folder 120, port type 1007 writes 3 into the device's
            ' SingleLines.dual_t1_config_id by SQL, leaving the Stations row unchanged. Any other
            ' port type sets the station's system_echo_config_id to 3.
            If nFolderType = 120 Then
                If nPortType = 1007 Then
                    nPortEnum = 3
                    ' nPortEnum here carries the configuration value 3, not a port enumeration.
                    sq = "UPDATE SingleLines SET SingleLines.dual_t1_config_id = " & CStr(nPortEnum)
                    sq = sq & " WHERE SingleLines.device_id = " & CStr(nDeviceID)
                    dbTgt.Execute(sq)
                Else
                    nStationConfig = 3
                    rsStation.Fields("system_echo_config_id").Value = nStationConfig
                End If
            End If
            rsStation.Update(1, False)
            rsStation.MoveNext()
        End While
        rsStation.Close()
        rsStation = Nothing
        'Populate Trunks DualT configurations
        rsTrunk = dbTgt.OpenRecordset("Trunks")
        While Not rsTrunk.EOF
            rsTrunk.Edit()
            nDeviceID = CInt(rsTrunk.Fields("device_id").Value)
            rsQd = dbTgt.OpenRecordset("SELECT * FROM [QueryDevices] WHERE [device_id] = " & CStr(nDeviceID))
            nFolderType = CShort(rsQd.Fields("folder_type").Value)
            If IsDBNull(rsQd.Fields("type_id").Value) Then
                nPortType = 0
                nBoardID = 0
                nPort = 0
            Else
                nPortType = CShort(rsQd.Fields("type_id").Value)
                nBoardID = CByte(rsQd.Fields("board_id").Value)
                nPort = CByte(rsQd.Fields("Port").Value)
            End If
            rsQd.Close()
            ' For folder 123, port type 1007 sets dual_t1_config_id to 4. Every other type, 880
            ' and 885 included, sets system_echo_config_id to 4.
            If nFolderType = 123 Then
                If (nPortType = 880) Or (nPortType = 885) Then
                    nDualTConfig = 4
                    rsTrunk.Fields("system_echo_config_id").Value = nDualTConfig
                ElseIf nPortType = 1007 Then
                    nDualTConfig = 4
                    rsTrunk.Fields("dual_t1_config_id").Value = nDualTConfig
                Else
                    nDualTConfig = 4
                    rsTrunk.Fields("system_echo_config_id").Value = nDualTConfig
                End If
            ElseIf nFolderType = 124 Or nFolderType = 125 Or nFolderType = 127 Then
                If nPortType = 1007 Then
                    nDualTConfig = 4
                    rsTrunk.Fields("dual_t1_config_id").Value = nDualTConfig
                ElseIf nPortType = 1006 Then
                    nDualTConfig = 4
                    rsTrunk.Fields("system_echo_config_id").Value = nDualTConfig
                End If
            ElseIf nFolderType = 126 Then
                If (nPortType = 1007) Or (nPortType = 1006) Then
                    qDT = dbTgt.QueryDefs("QueryT1PrimaryRateBoards")
                    ' Parameters are bound by position: 0 is the board and 1 is the port.
                    qDT.Parameters(CObj(0)).Value = nBoardID
                    qDT.Parameters(CObj(1)).Value = nPort
                    rsQdets = qDT.OpenRecordset(RecordsetTypeEnum.dbOpenForwardOnly)
                    Dim nSwitchTypeID As Byte = 0
                    ' Reads the first returned record. No match, or a switch_type_id above 255,
                    ' raises an error that goes to Err_Handler.
                    nSwitchTypeID = CByte(rsQdets.Fields("switch_type_id").Value)
                    rsQdets.Close()
                    If nSwitchTypeID <> 55 Then
                        If nPortType = 1007 Then
                            nDualTConfig = 4
                            rsTrunk.Fields("dual_t1_config_id").Value = nDualTConfig
                        Else
                            nDualTConfig = 4
                            rsTrunk.Fields("system_echo_config_id").Value = nDualTConfig
                        End If
                    Else
                        If nPortType = 1007 Then
                            nDualTConfig = 4
                            rsTrunk.Fields("dual_t1_config_id").Value = nDualTConfig
                        Else
                            nDualTConfig = 4
                            rsTrunk.Fields("system_echo_config_id").Value = nDualTConfig
                        End If
                    End If
                Else
                    nDualTConfig = 4
                    rsTrunk.Fields("system_echo_config_id").Value = nDualTConfig
                End If
            End If
            ' Every trunk row is committed, including those no branch changed.
            rsTrunk.Update(1, False)
            rsTrunk.MoveNext()
        End While
        rsTrunk.Close()
        ' A single increment covers both the station and trunk passes.
        frController.IncrementProgress()
Err_Bail:
        Exit Sub
Err_Handler:
        If HandleException("delta2317") Then
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
