Imports System.Globalization

''' <summary>
''' Plays the database programming tool's part: creates DBServer, records the database with
''' InitializeDatabase and runs one task with DoTask, then prints what DoTask returned.
''' Usage: DBServerExample database task folder [--rows] [item ...]
''' task and folder are AcsTaskId and FolderAreaCodes names or numbers. Each item is one element
''' of the task data: a number, True/False, Nothing, text, [a,b,c] (an array) or [a,b;c,d] (a 2-D array).
''' With --rows the task data is itself a 2-D array and each item is one row, a,b,c.
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: DBServerExample database task folder [--rows] [item ...]")
            Return 2
        End If

        Dim server As New DBAccessServer_6_3_9.DBServer
        If Not server.InitializeDatabase(args(0), False) Then Return 1

        Dim items As New List(Of String)(args.Skip(3))
        Dim arrTaskData As Object
        If items.Count > 0 AndAlso items(0) = "--rows" Then
            items.RemoveAt(0)
            arrTaskData = ParseTable(items.ToArray())
        Else
            arrTaskData = items.Select(Function(s) ParseItem(s)).ToArray()
        End If

        Console.WriteLine(server.DoTask(ParseCode("AcsTaskId", args(1)), ParseCode("FolderAreaCodes", args(2)), arrTaskData))
        Return 0
    End Function

    ''' <summary>A number, or a member name of the library's enum.</summary>
    Private Function ParseCode(ByVal strEnum As String, ByVal strValue As String) As Integer
        Dim n As Integer
        If Integer.TryParse(strValue, n) Then Return n
        Dim t As Type = GetType(DBAccessServer_6_3_9.DBServer).Assembly.GetType("DBAccessServer_6_3_9.Common+" & strEnum)
        Return CInt([Enum].Parse(t, strValue, True))
    End Function

    Private Function ParseItem(ByVal s As String) As Object
        If s.StartsWith("[") AndAlso s.EndsWith("]") Then
            Dim strInner As String = s.Substring(1, s.Length - 2)
            If strInner.Contains(";") Then Return ParseTable(strInner.Split(";"c))
            If strInner = "" Then Return New Object() {}
            Return strInner.Split(","c).Select(Function(v) ParseScalar(v)).ToArray()
        End If
        Return ParseScalar(s)
    End Function

    Private Function ParseTable(ByVal rows() As String) As Object(,)
        Dim cells = rows.Select(Function(r) r.Split(","c)).ToArray()
        Dim table(cells.Length - 1, cells.Max(Function(c) c.Length) - 1) As Object
        For i As Integer = 0 To cells.Length - 1
            For j As Integer = 0 To cells(i).Length - 1
                table(i, j) = ParseScalar(cells(i)(j))
            Next
        Next
        Return table
    End Function

    Private Function ParseScalar(ByVal s As String) As Object
        Dim n As Integer
        Dim d As Double
        Dim b As Boolean
        If Integer.TryParse(s, n) Then Return n
        If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        If Boolean.TryParse(s, b) Then Return b
        If s = "Nothing" Then Return Nothing
        Return s
    End Function

End Module
