' Converts boards of three legacy type ids into board type 1006. For each converted board it
' appends a PortFolders row for port 1, carrying the port_enum and port_type_id tied to the old
' type. Boards are edited in place while the port rows go through a separate append-only table
' recordset that stays open for the whole loop. One progress step is reported once the loop
' finishes.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta2301
    Public Function NumOperations() As Short
        Return 1
    End Function
    Public Function PertainsToVersion() As String
        Return "2.3.0.1"
    End Function
    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function
    Public Function PertainsToMinorVersion() As Integer
        Return 3
    End Function
    Public Function PertainsToDatabaseVersion() As Integer
        Return 0
    End Function
    Public Function PertainsToBuildID() As Integer
        Return 1
    End Function
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Err_Handler
        Dim nPortType As Short
        Dim bTypeFound As Boolean = False
        Dim nPortEnum As Byte
        Dim nPortTypeID As Short

        ''''Migration of Serial Boards Phase 2 - Being the RS232 port in 1.2
        Dim rsS As Recordset = dbTgt.OpenRecordset("Boards")
        ' Opened append-only because this routine only calls AddNew on it.
        Dim rsPF As Recordset = dbTgt.OpenRecordset("PortFolders", RecordsetTypeEnum.dbOpenTable, RecordsetOptionEnum.dbAppendOnly)
        Dim rsP As Recordset

        While Not rsS.EOF
            rsS.Edit()
            nPortType = rsS.Fields("type_id").Value
            ' this is type_id (board type) not port type.
            Select Case nPortType
                Case 253
                    bTypeFound = True
                    nPortEnum = 2 ' AUX in CMH1204Forms (tdb.mdb)
                    nPortTypeID = 1043
                Case 261
                    bTypeFound = True
                    nPortEnum = 6 'Lang1/ CompuLink
                    nPortTypeID = 1045
                Case 483
                    bTypeFound = True
                    nPortEnum = 7 'Lang1 /CompuLink
                    nPortTypeID = 1046
            End Select
            If bTypeFound Then
                rsS.Fields("type_id").Value = CShort(1006)

                ' rsP is only another reference to rsPF, so setting it to Nothing leaves the
                ' PortFolders recordset open for the next board.
                rsP = rsPF
                rsP.AddNew()
                rsP.Fields("board_id").Value = rsS.Fields("board_id").Value
                rsP.Fields("Port").Value = 1
                rsP.Fields("port_enum").Value = nPortEnum
                rsP.Fields("port_type_id").Value = nPortTypeID
                rsP.Update(1, False)
                rsP = Nothing
            End If
            ' Cleared on every row; otherwise a later board of another type would be converted
            ' using the previous mapping.
            bTypeFound = False
            rsS.Update(1, False)
            rsS.MoveNext()
        End While
        rsPF.Close()
        rsS.Close()
        rsS = Nothing
        rsPF = Nothing

        frController.IncrementProgress()
        ' Leaves before the labels, so a normal run never enters Err_Handler.
        Exit Sub

    Err_Bail:
        Exit Sub
    Err_Handler:
        If HandleException("delta2301") Then
            Resume
        Else
            Resume Err_Bail
        End If
    End Sub
End Class
