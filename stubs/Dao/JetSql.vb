' DAO stand-in (see Dao.vb): one SQLite connection per file, and the translation of the Jet SQL
' the code sends (statements, saved queries, FindFirst criteria, filters and defaults).
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Microsoft.Office.Interop.Access.Dao

    ''' <summary>An open file: its connection, shared by every Database on it, and its schema.</summary>
    Friend Class SqlFile
        Friend ReadOnly Cn As SqliteConnection
        Friend ReadOnly Key As String
        Friend Users As Integer
        Friend InTrans As Boolean
        Private ReadOnly m_counters As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_tables As New Dictionary(Of String, List(Of Field))(StringComparer.OrdinalIgnoreCase)
        Private m_queries As Dictionary(Of String, String)
        Private m_names As HashSet(Of String)

        Friend Sub New(ByVal strPath As String)
            Key = strPath
            Cn = New SqliteConnection("Data Source=" & strPath)
            Try
                Cn.Open()
                Rows("SELECT count(*) FROM sqlite_master")
            Catch ex As Exception
                Cn.Close()
                Throw Fail("'" & strPath & "' can't be opened as a database: " & ex.Message)
            End Try
        End Sub

        ''' <summary>Backslashes of Windows paths become slashes where the system uses them.</summary>
        Friend Shared Function FixPath(ByVal strPath As String) As String
            Return If(Path.DirectorySeparatorChar = "/"c, If(strPath, "").Replace("\"c, "/"c), If(strPath, ""))
        End Function

        ''' <summary>As stored: True is -1 as in Jet, dates are text.</summary>
        Friend Shared Function ToDb(ByVal v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Boolean Then Return If(CBool(v), -1, 0)
            ' Dates are stored as yyyy-MM-dd HH:mm:ss text, while Jet stores a Date/Time value as
            ' a number of days. Adding to or subtracting dates inside the SQL therefore works
            ' differently here than in Jet.
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Return v
        End Function

        Friend Function Command(ByVal strSql As String, ByVal values As IList(Of Object)) As SqliteCommand
            Dim cmd = Cn.CreateCommand()
            cmd.CommandText = strSql
            For i = 0 To If(values Is Nothing, 0, values.Count) - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, ToDb(values(i))))
            Next
            Return cmd
        End Function

        ''' <summary>Runs a command as a reader or for its row count; SQLite's errors become DAO errors.</summary>
        Friend Shared Function Run(ByVal cmd As SqliteCommand, ByVal bReader As Boolean, Optional ByVal strShown As String = Nothing) As Object
            Try
                If bReader Then Return cmd.ExecuteReader()
                Return cmd.ExecuteNonQuery()
            Catch ex As SqliteException
                Dim lines = ex.Message.Split(ControlChars.Lf)
                Throw Fail(lines(lines.Length - 1).Trim() & " (in: " & If(strShown, cmd.CommandText) & ")")
            End Try
        End Function

        Friend Function Exec(ByVal strSql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd = Command(strSql, values)
                Return CInt(Run(cmd, False))
            End Using
        End Function

        Friend Function Rows(ByVal strSql As String, ByVal ParamArray values() As Object) As List(Of Object())
            Dim lst As New List(Of Object())
            Using cmd = Command(strSql, values), r = DirectCast(Run(cmd, True), SqliteDataReader)
                While r.Read()
                    Dim v(r.FieldCount - 1) As Object
                    r.GetValues(v)
                    lst.Add(v)
                End While
            End Using
            Return lst
        End Function

        ''' <summary>Rows changed on this connection so far: a table-type recordset reloads when it moves.</summary>
        Friend Function Changes() As Long
            Return CLng(Rows("SELECT total_changes()")(0)(0))
        End Function

        ''' <summary>The next AutoNumber: past the table's largest value and every one handed out.</summary>
        Friend Function NextCounter(ByVal strTable As String, ByVal strColumn As String) As Integer
            ' The last value handed out is kept only in m_counters, in memory, for this SqlFile.
            ' After the file is opened again, numbering restarts just past the table's current
            ' maximum. Jet keeps the AutoNumber seed in the file itself, so it does not reuse the
            ' numbers of rows deleted from the top of the table.
            Dim lLast = Math.Max(LastCounter(strTable), CLng(Rows("SELECT ifnull(max(" & JetSql.Q(strColumn) & "), 0) FROM " & JetSql.Q(strTable))(0)(0))) + 1
            m_counters(strTable) = lLast
            Return CInt(lLast)
        End Function

        Friend Function LastCounter(ByVal strTable As String) As Long
            Dim lLast As Long
            m_counters.TryGetValue(strTable, lLast)
            Return lLast
        End Function

        ''' <summary>A table's columns in order, or Nothing when the file has no such table.</summary>
        Friend Function Table(ByVal strName As String) As List(Of Field)
            Dim cols As List(Of Field) = Nothing
            If m_tables.TryGetValue(strName, cols) Then Return cols
            Dim found = Rows("SELECT name FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", strName)
            If found.Count > 0 Then
                Dim strTable = CStr(found(0)(0))
                cols = New List(Of Field)
                For Each c In Rows("PRAGMA table_info(" & JetSql.Q(strTable) & ")")
                    cols.Add(New Field(Me, CStr(c(1)), Convert.ToString(c(2)), strTable, If(IsDBNull(c(4)), Nothing, CStr(c(4))), CInt(c(5))))
                Next
            End If
            m_tables(strName) = cols
            Return cols
        End Function

        ''' <summary>The tables that TableDefs lists: no MSys* or sqlite_* table.</summary>
        Friend Function TableNames() As List(Of String)
            ' Names starting with MSys are left out here. DAO's TableDefs also lists Access's MSys
            ' system tables, marked as system objects.
            Return Rows("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'MSys%' AND name NOT LIKE 'sqlite_%' ORDER BY name").ConvertAll(Function(r) CStr(r(0)))
        End Function

        ''' <summary>Saved queries by name: the rows of MSysQueries (Name, SQL).</summary>
        Friend Function Queries() As Dictionary(Of String, String)
            If m_queries Is Nothing Then
                m_queries = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                If Table("MSysQueries") IsNot Nothing Then
                    For Each r In Rows("SELECT Name, SQL FROM MSysQueries")
                        m_queries(CStr(r(0))) = CStr(r(1))
                    Next
                End If
            End If
            Return m_queries
        End Function

        Friend Function Query(ByVal strName As String) As String
            Dim strSql As String = Nothing
            Queries().TryGetValue(strName, strSql)
            Return strSql
        End Function

        ''' <summary>Every table, column, saved query and alias name of the file.</summary>
        Friend Function Names() As HashSet(Of String)
            If m_names Is Nothing Then
                m_names = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each r In Rows("SELECT name FROM sqlite_master WHERE type = 'table'")
                    m_names.Add(CStr(r(0)))
                    For Each c In Table(CStr(r(0)))
                        m_names.Add(c.Name)
                    Next
                Next
                For Each kv In Queries()
                    m_names.Add(kv.Key)
                    m_names.UnionWith(JetSql.Aliases(JetSql.Tokenize(kv.Value)))
                Next
            End If
            Return m_names
        End Function

        ''' <summary>Drops what is known of the schema and the saved queries.</summary>
        Friend Sub Forget()
            m_tables.Clear()
            m_queries = Nothing
            m_names = Nothing
        End Sub

        ''' <summary>Rewrites the DEFAULT clause of one column in the table's CREATE statement.</summary>
        Friend Sub SetDefault(ByVal strTable As String, ByVal strColumn As String, ByVal strExpr As String)
            If strExpr <> "" Then Rows("SELECT " & strExpr)
            Dim toks = JetSql.Tokenize(CStr(Rows("SELECT sql FROM sqlite_master WHERE type = 'table' AND name = @p0", strTable)(0)(0)), True)
            Dim nOpen = toks.IndexOf("(")
            Dim k = nOpen + 1
            While k > 0
                Dim e = JetSql.FindTop(toks, ",", k)
                If e < 0 Then e = JetSql.Closing(toks, nOpen)
                If JetSql.Bare(toks(k)).Equals(strColumn, StringComparison.OrdinalIgnoreCase) Then
                    Dim d = JetSql.FindTop(toks, "DEFAULT", k)
                    If d >= 0 AndAlso d < e Then
                        Dim n = If(toks(d + 1) = "(", JetSql.Closing(toks, d + 1) - d + 1, If(toks(d + 1) = "-" OrElse toks(d + 1) = "+", 3, 2))
                        toks.RemoveRange(d, n)
                        e -= n
                    End If
                    If strExpr <> "" Then toks.InsertRange(e, {"DEFAULT", "(" & strExpr & ")"})
                    Dim lVersion = CLng(Rows("PRAGMA schema_version")(0)(0))
                    Exec("PRAGMA writable_schema = ON")
                    Exec("UPDATE sqlite_master SET sql = @p0 WHERE type = 'table' AND name = @p1", JetSql.Sql(toks), strTable)
                    Exec("PRAGMA schema_version = " & (lVersion + 1))
                    Exec("PRAGMA writable_schema = OFF")
                    m_tables.Clear()
                    Return
                End If
                k = If(toks(e) = ",", e + 1, 0)
            End While
            Throw Fail("Field '" & strColumn & "' not found in table '" & strTable & "'.")
        End Sub
    End Class

    ''' <summary>
    ''' Jet SQL to SQLite: double-quoted strings become single-quoted, True/Yes -1 and False/No 0,
    ''' names after a dot are quoted, & is ||, Left(x, n) is substr(x, 1, n), LIKE patterns take * and ?,
    ''' parameters become @p0.., saved queries become WITH clauses, DELETE * FROM is DELETE FROM,
    ''' UPDATE drops qualifiers of its targets and INSERT/UPDATE skip rows that break a constraint.
    ''' </summary>
    Friend Module JetSql

        Friend Function Fail(ByVal strMessage As String) As Exception
            ' Every error raised by this stub carries the same code, 3000, whatever the cause. DAO
            ' raises a separate error number for each cause, such as a missing table or field, so
            ' code that branches on the number sees only 3000 here.
            Return New System.Runtime.InteropServices.COMException(strMessage, 3000)
        End Function

        ''' <summary>Tokens: 'string' (double-quoted ones rewritten, or names for DDL), [name], word,
        ''' number or symbol.</summary>
        Friend Function Tokenize(ByVal strSql As String, Optional ByVal bQuotedNames As Boolean = False) As List(Of String)
            Dim toks As New List(Of String)
            If strSql Is Nothing Then strSql = ""
            Dim i = 0
            Dim n = strSql.Length
            While i < n
                Dim c = strSql(i)
                Dim j = i + 1
                If Char.IsWhiteSpace(c) Then
                    i = j
                    Continue While
                ElseIf c = "'"c OrElse c = """"c Then
                    Dim sb As New StringBuilder("'")
                    Do
                        If j >= n Then Throw Fail("Unterminated string in: " & strSql)
                        If strSql(j) = c Then
                            If j + 1 >= n OrElse strSql(j + 1) <> c Then Exit Do
                            j += 1
                        End If
                        sb.Append(If(strSql(j) = "'"c, "''", CStr(strSql(j))))
                        j += 1
                    Loop
                    toks.Add(If(bQuotedNames AndAlso c = """"c, "[" & sb.ToString(1, sb.Length - 1) & "]", sb.Append("'"c).ToString()))
                    i = j + 1
                    Continue While
                ElseIf c = "["c Then
                    j = strSql.IndexOf("]"c, i) + 1
                    If j = 0 Then Throw Fail("Unterminated [name] in: " & strSql)
                ElseIf Char.IsDigit(c) Then
                    While j < n AndAlso (Char.IsDigit(strSql(j)) OrElse (strSql(j) = "."c AndAlso j + 1 < n AndAlso Char.IsDigit(strSql(j + 1))))
                        j += 1
                    End While
                    ' A name may begin with digits (85X8FarEndDecouplingValues, digits again after its
                    ' first letters); a number glued to a keyword (5AND) stays a number.
                    Dim word = Regex.Match(strSql.Substring(j), "^[A-Za-z_]\w*").Value
                    If Regex.IsMatch(word, "\d") Then
                        toks.Add(Q(strSql.Substring(i, j - i) & word))
                        i = j + word.Length
                        Continue While
                    End If
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < n AndAlso (Char.IsLetterOrDigit(strSql(j)) OrElse strSql(j) = "_"c)
                        j += 1
                    End While
                ElseIf j < n AndAlso Array.IndexOf({"<>", "<=", ">=", "!=", "||"}, strSql.Substring(i, 2)) >= 0 Then
                    j += 1
                End If
                toks.Add(strSql.Substring(i, j - i))
                i = j
            End While
            Return toks
        End Function

        Friend Function Sql(ByVal toks As List(Of String)) As String
            Dim sb As New StringBuilder
            For k = 0 To toks.Count - 1
                If k > 0 AndAlso toks(k) <> "." AndAlso toks(k - 1) <> "." Then sb.Append(" "c)
                sb.Append(toks(k))
            Next
            Return sb.ToString()
        End Function

        Friend Function IsName(ByVal t As String) As Boolean
            Return t.Length > 0 AndAlso (Char.IsLetter(t(0)) OrElse t(0) = "_"c OrElse t(0) = "["c)
        End Function

        Friend Function Bare(ByVal t As String) As String
            Return If(t.StartsWith("[") AndAlso t.EndsWith("]"), t.Substring(1, t.Length - 2), t)
        End Function

        Friend Function Q(ByVal strName As String) As String
            Return "[" & strName & "]"
        End Function

        Friend Function IndexOfName(ByVal names As IList(Of String), ByVal strName As String) As Integer
            For i = 0 To If(names Is Nothing, 0, names.Count) - 1
                If String.Equals(names(i), strName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The first token from nStart, outside parentheses, that is one of strWords; -1 if none
        ''' before the enclosing parenthesis closes.</summary>
        Friend Function FindTop(ByVal toks As List(Of String), ByVal strWords As String, ByVal nStart As Integer) As Integer
            Dim d = 0
            For k = nStart To toks.Count - 1
                If toks(k) = "(" Then
                    d += 1
                ElseIf toks(k) = ")" Then
                    d -= 1
                    If d < 0 Then Return -1
                ElseIf d = 0 AndAlso (" " & strWords & " ").Contains(" " & toks(k).ToUpperInvariant() & " ") Then
                    Return k
                End If
            Next
            Return -1
        End Function

        Friend Function Closing(ByVal toks As List(Of String), ByVal nOpen As Integer) As Integer
            Dim d = 0
            For k = nOpen To toks.Count - 1
                If toks(k) = "(" Then d += 1
                If toks(k) = ")" Then d -= 1
                If d = 0 Then Return k
            Next
            Throw Fail("Unbalanced parentheses in: " & Sql(toks))
        End Function

        ''' <summary>Removes a leading PARAMETERS clause, adding its names to declared, and a final ';'.</summary>
        Friend Function StripParams(ByVal toks As List(Of String), ByVal declared As List(Of String)) As List(Of String)
            If toks.Count > 0 AndAlso toks(0).Equals("PARAMETERS", StringComparison.OrdinalIgnoreCase) Then
                Dim e = toks.IndexOf(";")
                If e < 0 Then Throw Fail("PARAMETERS clause without ';' in: " & Sql(toks))
                Dim k = 1
                Do
                    If declared IsNot Nothing Then declared.Add(Bare(toks(k)))
                    k = FindTop(toks, ",", k) + 1
                Loop While k > 0 AndAlso k < e
                toks.RemoveRange(0, e + 1)
            End If
            If toks.Count > 0 AndAlso toks(toks.Count - 1) = ";" Then toks.RemoveAt(toks.Count - 1)
            Return toks
        End Function

        ''' <summary>The token rewrites that need no schema; params become @p + their index.</summary>
        Friend Function Translate(ByVal toks As List(Of String), ByVal params As IList(Of String)) As List(Of String)
            Dim o As New List(Of String)
            Dim ones As New HashSet(Of Integer)
            Dim nColumnsEnd = If(toks.Count > 3 AndAlso toks(0).ToUpperInvariant() = "INSERT" AndAlso toks(3) = "(", Closing(toks, 3), -1)
            For k = 0 To toks.Count - 1
                Dim t = toks(k)
                Dim u = t.ToUpperInvariant()
                Dim strPrev = If(o.Count > 0, o(o.Count - 1), "")
                Dim strNext = If(k + 1 < toks.Count, toks(k + 1), "")
                Dim p = If(k > nColumnsEnd AndAlso IsName(t) AndAlso strNext <> ".", IndexOfName(params, Bare(t)), -1)
                If strPrev = "." AndAlso IsName(t) Then
                    t = Q(Bare(t))
                ElseIf p >= 0 Then
                    t = "@p" & p
                ElseIf (u = "TRUE" OrElse u = "YES") AndAlso strNext <> "." Then
                    t = "-1"
                ElseIf (u = "FALSE" OrElse u = "NO") AndAlso strNext <> "." Then
                    t = "0"
                ElseIf u = "LEFT" AndAlso strNext = "(" Then
                    t = "substr"
                    ones.Add(FindTop(toks, ",", k + 2))
                ElseIf t = "&" Then
                    t = "||"
                ElseIf t.StartsWith("'") AndAlso strPrev.ToUpperInvariant() = "LIKE" Then
                    t = t.Replace("*", "%").Replace("?", "_")
                End If
                o.Add(t)
                If ones.Contains(k) Then o.AddRange({"1", ","})
            Next
            Return o
        End Function

        Friend Function Aliases(ByVal toks As List(Of String)) As List(Of String)
            Dim lst As New List(Of String)
            For k = 0 To toks.Count - 2
                If toks(k).Equals("AS", StringComparison.OrdinalIgnoreCase) Then lst.Add(Bare(toks(k + 1)))
            Next
            Return lst
        End Function

        ''' <summary>The PARAMETERS names, then bracketed names that are no table, column, query or alias.</summary>
        Friend Function ParameterNames(ByVal f As SqlFile, ByVal strSql As String) As List(Of String)
            Dim names As New List(Of String)
            Dim toks = StripParams(Tokenize(strSql), names)
            Dim aliases = JetSql.Aliases(toks)
            For k = 0 To toks.Count - 1
                Dim strName = Bare(toks(k))
                If toks(k).StartsWith("[") AndAlso (k = 0 OrElse toks(k - 1) <> ".") AndAlso (k + 1 = toks.Count OrElse toks(k + 1) <> ".") _
                    AndAlso Not f.Names().Contains(strName) AndAlso IndexOfName(aliases, strName) < 0 AndAlso IndexOfName(names, strName) < 0 Then names.Add(strName)
            Next
            Return names
        End Function

        ''' <summary>"WITH [query] AS (its SQL), ..." for the saved queries the statement uses, or "".</summary>
        Friend Function WithQueries(ByVal f As SqlFile, ByVal toks As List(Of String)) As String
            Dim sb As New StringBuilder
            AddQueries(f, toks, New List(Of String), sb)
            Return If(sb.Length = 0, "", "WITH " & sb.ToString() & " ")
        End Function

        Private Sub AddQueries(ByVal f As SqlFile, ByVal toks As List(Of String), ByVal done As List(Of String), ByVal sb As StringBuilder)
            For k = 0 To toks.Count - 1
                Dim strName = Bare(toks(k))
                If IsName(toks(k)) AndAlso (k = 0 OrElse toks(k - 1) <> ".") AndAlso (k + 1 = toks.Count OrElse (toks(k + 1) <> "(" AndAlso toks(k + 1) <> ".")) _
                    AndAlso IndexOfName(done, strName) < 0 AndAlso f.Query(strName) IsNot Nothing AndAlso f.Table(strName) Is Nothing Then
                    done.Add(strName)
                    Dim inner = Translate(StripParams(Tokenize(f.Query(strName)), Nothing), Nothing)
                    AddQueries(f, inner, done, sb)
                    sb.Append(If(sb.Length > 0, ", ", "")).Append(Q(strName)).Append(" AS (").Append(Sql(inner)).Append(")")
                End If
            Next
        End Sub

        ''' <summary>The base tables named in a FROM (or UPDATE) clause, as {table, name used for it}.</summary>
        Friend Function Refs(ByVal f As SqlFile, ByVal toks As List(Of String), ByVal nFrom As Integer, ByVal nTo As Integer) As List(Of String())
            Dim lst As New List(Of String())
            Dim k = nFrom
            While k < nTo
                Dim t = toks(k)
                Dim strPrev = If(k > 0, toks(k - 1).ToUpperInvariant(), "")
                If t = "(" AndAlso k + 1 < nTo AndAlso toks(k + 1).Equals("SELECT", StringComparison.OrdinalIgnoreCase) Then
                    k = Closing(toks, k)
                ElseIf IsName(t) AndAlso " FROM JOIN UPDATE , ( ".Contains(" " & strPrev & " ") _
                    AndAlso (strPrev <> "(" OrElse (k > 1 AndAlso " FROM JOIN ( ".Contains(" " & toks(k - 2).ToUpperInvariant() & " "))) _
                    AndAlso (k + 1 >= toks.Count OrElse (toks(k + 1) <> "(" AndAlso toks(k + 1) <> ".")) _
                    AndAlso f.Table(Bare(t)) IsNot Nothing Then
                    Dim strAlias = t
                    If k + 2 < nTo AndAlso toks(k + 1).Equals("AS", StringComparison.OrdinalIgnoreCase) Then
                        strAlias = toks(k + 2)
                    ElseIf k + 1 < nTo AndAlso IsName(toks(k + 1)) AndAlso Not " INNER LEFT RIGHT OUTER CROSS JOIN ON WHERE GROUP ORDER HAVING UNION SET ".Contains(" " & toks(k + 1).ToUpperInvariant() & " ") Then
                        strAlias = toks(k + 1)
                    End If
                    lst.Add({Bare(t), strAlias})
                End If
                k += 1
            End While
            Return lst
        End Function

        ''' <summary>A SELECT with the rowid of each base table added (as __rid0..) so rows can be written back.</summary>
        Friend Function SelectSql(ByVal f As SqlFile, ByVal strSql As String, ByVal params As IList(Of String)) As String
            Dim toks = Translate(StripParams(Tokenize(strSql), Nothing), params)
            If toks.Count > 1 AndAlso toks(0).ToUpperInvariant() = "SELECT" AndAlso Not " DISTINCT DISTINCTROW TOP ".Contains(" " & toks(1).ToUpperInvariant() & " ") _
                AndAlso FindTop(toks, "GROUP UNION", 0) < 0 Then
                Dim nFrom = FindTop(toks, "FROM", 1)
                If nFrom > 0 Then
                    Dim nEnd = FindTop(toks, "WHERE GROUP ORDER HAVING UNION", nFrom)
                    Dim lst = Refs(f, toks, nFrom, If(nEnd < 0, toks.Count, nEnd))
                    For i = lst.Count - 1 To 0 Step -1
                        toks.Insert(nFrom, ", " & lst(i)(1) & ".rowid AS __rid" & i)
                    Next
                End If
            End If
            Return WithQueries(f, toks) & Sql(toks)
        End Function

        ''' <summary>Runs an action query (Execute).</summary>
        Friend Sub Run(ByVal f As SqlFile, ByVal strSql As String, ByVal params As IList(Of String), ByVal values As IList(Of Object))
            Dim binds = If(values Is Nothing, New Object() {}, New List(Of Object)(values).ToArray())
            Dim m = Regex.Match(If(strSql, "").Trim(), "^INSERT\s+INTO\s+(\S+)\s+SELECT\s+\*\s+FROM\s+(\S+)\s+IN\s+'((?:[^']|'')*)'\s*;?$", RegexOptions.IgnoreCase)
            If m.Success Then
                CopyIn(f, Bare(m.Groups(1).Value), Bare(m.Groups(2).Value), m.Groups(3).Value.Replace("''", "'"))
                Return
            End If
            Dim toks = Translate(StripParams(Tokenize(strSql), Nothing), params)
            If toks.Count = 0 Then Throw Fail("Empty SQL statement.")
            Dim strWith = WithQueries(f, toks)
            Select Case toks(0).ToUpperInvariant()
                Case "DELETE"
                    Dim nFrom = FindTop(toks, "FROM", 1)
                    If nFrom > 1 Then toks.RemoveRange(1, nFrom - 1)
                Case "UPDATE"
                    Dim nSet = FindTop(toks, "SET", 1)
                    If nSet < 0 Then Throw Fail("UPDATE without SET: " & strSql)
                    If toks.GetRange(1, nSet - 1).Exists(Function(t) t.Equals("JOIN", StringComparison.OrdinalIgnoreCase)) Then
                        JoinUpdate(f, toks, nSet, binds, strWith)
                        Return
                    End If
                    Dim a = nSet + 1
                    Do
                        If a + 1 < toks.Count AndAlso toks(a + 1) = "." Then toks.RemoveRange(a, 2)
                        a = FindTop(toks, ", WHERE", a) + 1
                    Loop While a > 0 AndAlso toks(a - 1) = ","
                    toks.Insert(1, "OR IGNORE")
                Case "INSERT"
                    toks.Insert(1, "OR IGNORE")
                    FillCounter(f, toks)
            End Select
            f.Exec(strWith & Sql(toks), binds)
        End Sub

        ''' <summary>An INSERT with a column list that leaves out the table's AutoNumber gets it filled in.</summary>
        Private Sub FillCounter(ByVal f As SqlFile, ByVal toks As List(Of String))
            Dim cols = If(toks.Count > 4 AndAlso toks(4) = "(", f.Table(Bare(toks(3))), Nothing)
            If cols Is Nothing Then Return
            Dim e = Closing(toks, 4)
            Dim listed = toks.GetRange(5, e - 5).ConvertAll(Function(t) Bare(t))
            Dim counter = cols.Find(Function(c) c.IsCounter AndAlso IndexOfName(listed, c.Name) < 0)
            If counter Is Nothing Then Return
            Dim strSource = Sql(toks.GetRange(e + 1, toks.Count - e - 1))
            toks.RemoveRange(e, toks.Count - e)
            toks.AddRange({",", Q(counter.Name), ")", "SELECT *, (SELECT max(ifnull(max(" & Q(counter.Name) & "), 0), " & f.LastCounter(counter.SourceTable) & ") FROM " &
                           Q(counter.SourceTable) & ") + row_number() OVER () FROM (" & strSource & ")"})
        End Sub

        ''' <summary>An UPDATE over a join: every row and value is read first, then each table is updated.</summary>
        Private Sub JoinUpdate(ByVal f As SqlFile, ByVal toks As List(Of String), ByVal nSet As Integer, ByVal binds() As Object, ByVal strWith As String)
            Dim nWhere = FindTop(toks, "WHERE", nSet)
            If nWhere < 0 Then nWhere = toks.Count
            Dim lst = Refs(f, toks, 0, nSet)
            Dim targets As New List(Of Integer), cols As New List(Of String), exprs As New List(Of String)
            Dim a = nSet + 1
            While a < nWhere
                Dim e = FindTop(toks, ",", a)
                If e < 0 OrElse e > nWhere Then e = nWhere
                Dim nEq = toks.IndexOf("=", a)
                Dim bQualified = toks(a + 1) = "."
                Dim strColumn = Bare(toks(If(bQualified, a + 2, a)))
                Dim r = lst.FindIndex(Function(x) If(bQualified, IndexOfName({x(0), Bare(x(1))}, Bare(toks(a))) >= 0,
                                                     f.Table(x(0)).Exists(Function(c) c.Name.Equals(strColumn, StringComparison.OrdinalIgnoreCase))))
                If r < 0 Then Throw Fail("No table of the join has the column '" & strColumn & "' in: " & Sql(toks))
                targets.Add(r)
                cols.Add(Q(strColumn))
                exprs.Add(Sql(toks.GetRange(nEq + 1, e - nEq - 1)))
                a = e + 1
            End While
            Dim strSelect = strWith & "SELECT " & String.Join(", ", lst.ConvertAll(Function(x) x(1) & ".rowid")) & ", " & String.Join(", ", exprs) &
                " FROM " & Sql(toks.GetRange(1, nSet - 1)) & " " & Sql(toks.GetRange(nWhere, toks.Count - nWhere))
            For Each row In f.Rows(strSelect, binds)
                For r = 0 To lst.Count - 1
                    Dim sets As New List(Of String), values As New List(Of Object)
                    For i = 0 To targets.Count - 1
                        If targets(i) = r Then
                            sets.Add(cols(i) & " = @p" & values.Count)
                            values.Add(row(lst.Count + i))
                        End If
                    Next
                    If sets.Count = 0 OrElse IsDBNull(row(r)) Then Continue For
                    values.Add(row(r))
                    f.Exec("UPDATE OR IGNORE " & Q(lst(r)(0)) & " SET " & String.Join(", ", sets) & " WHERE rowid = @p" & (values.Count - 1), values.ToArray())
                Next
            Next
        End Sub

        ''' <summary>INSERT INTO t SELECT * FROM s IN 'file': the columns both tables have, by name.</summary>
        Private Sub CopyIn(ByVal f As SqlFile, ByVal strTarget As String, ByVal strSource As String, ByVal strFile As String)
            Dim strPath = SqlFile.FixPath(strFile)
            If Not File.Exists(strPath) Then Throw Fail("Could not find file '" & strFile & "'.")
            Dim cols = f.Table(strTarget)
            If cols Is Nothing Then Throw Fail("Cannot find the table '" & strTarget & "'.")
            f.Exec("ATTACH DATABASE @p0 AS __in", Path.GetFullPath(strPath))
            Try
                Dim have = f.Rows("PRAGMA __in.table_info(" & Q(strSource) & ")").ConvertAll(Function(r) CStr(r(1)))
                Dim both = cols.FindAll(Function(c) IndexOfName(have, c.Name) >= 0).ConvertAll(Function(c) Q(c.Name))
                If both.Count = 0 Then Throw Fail("'" & strTarget & "' shares no column with '" & strSource & "' in '" & strFile & "'.")
                Dim strCols = String.Join(", ", both)
                f.Exec("INSERT OR IGNORE INTO main." & Q(strTarget) & " (" & strCols & ") SELECT " & strCols & " FROM __in." & Q(strSource))
            Finally
                f.Exec("DETACH DATABASE __in")
            End Try
        End Sub

    End Module

End Namespace
