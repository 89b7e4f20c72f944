' Sets calling_name_propagation_method to True on every ISDNPorts row in the target database whose
' switch_type_id is 34. It then reports the single progress step that NumOperations declares.
Imports Microsoft.Office.Interop.Access

Class delta23625
    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String
        Return "2.3.6.25"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function

    Public Function PertainsToMinorVersion() As Integer
        Return 3
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        Return 6
    End Function

    Public Function PertainsToBuildID() As Integer
        Return 25
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Dao.Database, ByRef dbTgt As Dao.Database, ByRef frController As frMain)
        On Error GoTo ErrorHandler

        Dim strSQL As String
        ' The two pieces form one UPDATE statement. The trailing space on the first piece keeps
        ' True apart from WHERE.
        strSQL = "UPDATE ISDNPorts SET ISDNPorts.calling_name_propagation_method = True "
        strSQL = strSQL & "WHERE ISDNPorts.switch_type_id = 34"

        dbTgt.Execute(strSQL)

        frController.IncrementProgress()

HandleWay:
        Exit Sub

ErrorHandler:
        If HandleException("delta23625") Then Resume
        Resume HandleWay
    End Sub
End Class
