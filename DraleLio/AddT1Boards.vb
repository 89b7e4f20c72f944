' Records a newly added board in two tables: a reference-clock entry in PortsInfo and a port entry
' in T1E1Ports. Init must run first to open both tables for appending, and Add then uses them. Add
' reads the highest existing order from a stored query, trying port type 2 and falling back to 1,
' then appends one row to each table. Class_Terminate_Renamed closes both recordsets.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports DAO = Microsoft.Office.Interop.Access.Dao

Friend Class AddT1Boards
	
	Private m_rcdPortsInfo As DAO.Recordset
	Private m_rcdT1E1Ports As DAO.Recordset
	
	Public Sub Init(ByRef dbDatabase As DAO.Database)
		
		' Append-only table recordsets stay open across calls, so each Add call writes through
		' them without reopening.
		m_rcdPortsInfo = dbDatabase.OpenRecordset("PortsInfo", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)
		m_rcdT1E1Ports = dbDatabase.OpenRecordset("T1E1Ports", DAO.RecordsetTypeEnum.dbOpenTable, DAO.RecordsetOptionEnum.dbAppendOnly)
		
	End Sub
	
	
	Private Sub Class_Terminate_Renamed()
		
		m_rcdPortsInfo.Close()
		m_rcdT1E1Ports.Close()
		m_rcdPortsInfo = Nothing
		m_rcdT1E1Ports = Nothing
		
	End Sub
	
    Public Sub Add(ByRef dbDatabase As DAO.Database, ByRef byteBoardID As Byte, ByRef intBoardType As Short)

        Dim qdfTemp As DAO.QueryDef
        Dim rcdTemp As DAO.Recordset
        Dim byteMaxOrderValue As Byte
        Dim bytePortType As Byte

        qdfTemp = dbDatabase.QueryDefs("QueryT1ReferenceClockListByType")

        ' Type 2 is tried first; if it returns no rows, the query is rerun with type 1, and that
        ' fallback type is what gets stored.
        bytePortType = 2
        qdfTemp.Parameters(0).Value = bytePortType
        rcdTemp = qdfTemp.OpenRecordset(DAO.RecordsetTypeEnum.dbOpenForwardOnly)

        If rcdTemp.EOF Then
            rcdTemp.Close()

            bytePortType = 1
            qdfTemp.Parameters(0).Value = bytePortType
            rcdTemp = qdfTemp.OpenRecordset(DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        End If

        ' With no rows for either type the order starts at 0, so the first board gets Order 1; if
        ' MaxOfOrder is 3, the new row gets 4.
        If (Not rcdTemp.EOF) Then
            byteMaxOrderValue = rcdTemp.Fields("MaxOfOrder").Value
        Else
            byteMaxOrderValue = 0
        End If

        rcdTemp.Close()

        'Add the reference clock pointer on board table for the newly inserted board

        With m_rcdPortsInfo
            .AddNew()
            .Fields("board_id").Value = byteBoardID
            .Fields("reference_clock_list_type").Value = bytePortType
            .Fields("Order").Value = byteMaxOrderValue + 1
            'Add T1Port

            With m_rcdT1E1Ports
                .AddNew()
                .Fields("board_id").Value = byteBoardID
                .Fields("line_impedance_id").Value = 0

                'Add T1 parameters
                If (intBoardType = 261) Then
                    ' Only board type 261 gets framing, zero-code suppression and line build-out
                    ' values; other types leave these fields unset.
                    .Fields("framing_type_id").Value = 1
                    .Fields("zero_code_suppression_id").Value = 2
                    .Fields("line_build_out_id").Value = 0
                End If

                ' The port row is saved before the pending PortsInfo row is saved.
                .Update(DAO.UpdateTypeEnum.dbUpdateRegular)
            End With

            .Update(DAO.UpdateTypeEnum.dbUpdateRegular)
        End With

    End Sub
End Class
