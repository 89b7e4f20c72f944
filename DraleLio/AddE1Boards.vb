' Adds the database rows for a new board: one row in PortsInfo and one in T1E1Ports. Both go
' through append-only table recordsets that Init opens, so Init must run before Add;
' Class_Terminate_Renamed closes them.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Friend Class AddE1Boards

    Dim m_rcdPortsInfo As Access.Dao.Recordset
    Dim m_rcdT1E1Ports As Access.Dao.Recordset

    Public Sub Init(ByRef dbDatabase As Access.Dao.Database)
        m_rcdPortsInfo = dbDatabase.OpenRecordset("PortsInfo", Access.Dao.RecordsetTypeEnum.dbOpenTable, Access.Dao.RecordsetOptionEnum.dbAppendOnly)
        m_rcdT1E1Ports = dbDatabase.OpenRecordset("T1E1Ports", Access.Dao.RecordsetTypeEnum.dbOpenTable, Access.Dao.RecordsetOptionEnum.dbAppendOnly)
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_rcdPortsInfo.Close()
        m_rcdT1E1Ports.Close()
        m_rcdPortsInfo = Nothing
        m_rcdT1E1Ports = Nothing
    End Sub

    Public Sub Add(ByRef dbDatabase As Access.Dao.Database, ByRef byteBoardID As Byte, ByRef intBoardType As Short)
        Dim byteMaxOrder As Byte
        Dim bytePortCountryCode As Byte
        ' Parameter value 2 is tried first. If the query returns no rows it is reopened with 1,
        ' and the value last used is stored as reference_clock_list_type. Order is the query's
        ' MaxOfOrder plus 1, or 1 when no row comes back.
        Dim qdfTmp As Access.Dao.QueryDef = dbDatabase.QueryDefs("QueryE1ReferenceClockListByType")
        Dim rcdTmp As Access.Dao.Recordset
        bytePortCountryCode = 2
        qdfTmp.Parameters(0).Value = bytePortCountryCode
        rcdTmp = qdfTmp.OpenRecordset(Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        If rcdTmp.EOF Then
            rcdTmp.Close()
            bytePortCountryCode = 1
            qdfTmp.Parameters(0).Value = bytePortCountryCode
            rcdTmp = qdfTmp.OpenRecordset(Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        End If
        If Not rcdTmp.EOF Then
            byteMaxOrder = rcdTmp.Fields("MaxOfOrder").Value
        Else
            byteMaxOrder = 0
        End If
        rcdTmp.Close()
        With m_rcdPortsInfo
            .AddNew()
            .Fields("board_id").Value = byteBoardID
            .Fields("reference_clock_list_type").Value = bytePortCountryCode
            .Fields("Order").Value = byteMaxOrder + 1

            With m_rcdT1E1Ports
                .AddNew()
                .Fields("board_id").Value = byteBoardID
                .Fields("zero_code_suppression_id").Value = 3
                If (intBoardType = 491) Then
                    .Fields("framing_type_id").Value = 2
                    .Fields("crc_processing").Value = 0
                ElseIf (intBoardType = 483) Then
                    .Fields("framing_type_id").Value = 3
                    .Fields("line_build_out_id").Value = 0
                End If
                ' The T1E1Ports row is saved before the PortsInfo row, so if the outer Update
                ' fails the T1E1Ports row remains. Board types other than 491 and 483 get only
                ' board_id and zero_code_suppression_id.
                .Update()
            End With
            .Update()
        End With
    End Sub
End Class
