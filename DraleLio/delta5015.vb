Class delta5015

    Public Function NumOperations() As Short
        NumOperations = 2
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "5.0.1.5"
        Return PertainsToVersion
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 5
        Return PertainsToMajorVersion
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
        Return PertainsToMinorVersion
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 1
        Return PertainsToDatabaseVersion
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 5
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleException

        Dim eDummy As Short
        Dim rec850Src As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rec850Tgt As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rec As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nNewKeysetID As Integer

        '
        '   The Keysets table is typically empty.  Coming from the 4.0.5 image, it
        '	is also empty.	Coming from the version 4.0.1.9 (image #1.9_Production),
        '	there are four entries for 850 keysets.
        '

        '
        '   Handle the IP set by walking the source system to
        '   collect the IP sets.
        '
        rec850Src = dbSrc.OpenRecordset("SELECT * FROM [Devices] " & _
                    "WHERE [device_type] = 850")
        ' Keysets is opened by table name. Each source device adds one new row holding only its
        ' device_id, and since rows are only appended, anything already in Keysets stays as it is.
        rec850Tgt = dbTgt.OpenRecordset("Keysets")
        Do While rec850Src.EOF = False
            rec850Tgt.AddNew()
            nNewKeysetID = rec850Src.Fields("device_id").Value
            rec850Tgt.Fields("device_id").Value = nNewKeysetID
            rec850Tgt.Update()
            rec850Src.MoveNext()
        Loop

        rec850Src.Close()
        rec850Tgt.Close()

        frController.IncrementProgress()

        '
        '   Fix defaults in MetaDatabase if not more than 11
        '
        eDummy = 11
        rec = dbTgt.OpenRecordset("MetaDatabase")
        rec.MoveFirst()
        ' Only the first MetaDatabase row is changed, and each of the two fields is compared
        ' against the floor on its own.
        If (rec.EOF = False) Then
            rec.Edit()
            If (rec.Fields("user_destinations").Value <= eDummy) Then
                rec.Fields("user_destinations").Value = eDummy
            End If
            If (rec.Fields("user_step_destinations").Value <= eDummy) Then
                rec.Fields("user_step_destinations").Value = eDummy
            End If
            rec.Update()
        End If
        rec.Close()

        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:
        ' If HandleException returns True, the failing statement is retried; otherwise the rest of
        ' the upgrade is skipped.
        If HandleException("delta5015") Then Resume
        Resume ExitPoint
    End Sub
End Class
