' DAO stand-in (see Dao.vb): recordsets and fields. Rows are read when the recordset opens, each
' with the rowid of its base tables, so Edit/Update/Delete write back through tables, joins and
' saved queries.
Imports Mono.Data.Sqlite

Namespace Microsoft.Office.Interop.Access.Dao

    Friend Class Row
        Friend V() As Object
        Friend Ids() As Object
        Friend Key As Integer
        Private Shared s_nKeys As Integer

        Friend Sub New(ByVal v() As Object, ByVal ids() As Object)
            Me.V = v
            Me.Ids = ids
            s_nKeys += 1
            Key = s_nKeys
        End Sub
    End Class

    Public Class Recordset
        ''' <summary>Where FindFirst, FindNext and Filter evaluate criteria: a copy of the rows.</summary>
        Private Shared s_mem As SqliteConnection
        Private Shared s_nMem As Integer

        Private ReadOnly m_file As SqlFile
        Private ReadOnly m_strName As String
        Private m_strTable As String
        Private m_fields As New List(Of Field)
        Private m_tables As New List(Of String)
        Private m_rows As New List(Of Row)
        Private m_nPos As Integer
        Private m_nVisited As Integer
        Private m_bDeleted As Boolean
        Private m_nMode As Integer
        Private m_buffer() As Object
        Private m_dirty() As Boolean
        Private m_nSavedPos As Integer
        Private m_defaults() As Object
        Private m_bNoMatch As Boolean
        Private m_strIndex As String
        Private m_indexCols As List(Of String)
        Private m_lChanges As Long
        Private m_strMem As String
        Private m_fieldList As DaoCollection(Of Field)

        Public Property Filter As String = ""

        Friend Sub New(ByVal db As Database, ByVal strSource As String, ByVal nType As RecordsetTypeEnum, ByVal nOptions As RecordsetOptionEnum, ByVal params As List(Of Parameter), ByVal strName As String)
            m_file = db.File
            Dim strSql = If(strSource, "").Trim()
            Dim names As List(Of String) = Nothing
            Dim values As List(Of Object) = Nothing
            If params IsNot Nothing Then
                names = params.ConvertAll(Function(p) p.Name)
                values = params.ConvertAll(Function(p) p.Value)
            End If
            m_strName = If(strName, strSql)
            If Text.RegularExpressions.Regex.IsMatch(strSql, "^(\[[^\]]+\]|\w+)$") Then
                Dim strBare = JetSql.Bare(strSql)
                Dim cols = m_file.Table(strBare)
                If cols IsNot Nothing Then
                    m_strName = cols(0).SourceTable
                    ' Only dbOpenTable, or no type, gives a table-type recordset here, and every
                    ' other type, dbOpenSnapshot included, loads the same way and stays updatable;
                    ' DAO refuses Edit and AddNew on a snapshot.
                    If nType = 0 OrElse nType = RecordsetTypeEnum.dbOpenTable Then m_strTable = m_strName
                    strSql = "SELECT * FROM " & JetSql.Q(m_strName)
                Else
                    strSql = m_file.Query(strBare)
                    If strSql Is Nothing Then Throw Fail("Cannot find the input table or query '" & strBare & "'.")
                    m_strName = strBare
                End If
            End If
            If m_strTable IsNot Nothing Then
                strSql = "SELECT *, rowid AS __rid0 FROM " & JetSql.Q(m_strTable)
            Else
                strSql = JetSql.SelectSql(m_file, strSql, names)
            End If
            ' Of the options, only dbAppendOnly changes anything in this stub, so dbReadOnly
            ' leaves the recordset updatable, unlike DAO, where it blocks every change.
            If (nOptions And RecordsetOptionEnum.dbAppendOnly) <> 0 Then strSql &= " LIMIT 0"
            Load(strSql, values)
        End Sub

        Private Sub Load(ByVal strSql As String, ByVal values As IList(Of Object))
            Dim bFirst = m_fieldList Is Nothing
            m_rows = New List(Of Row)
            Using cmd = m_file.Command(strSql, values), r = DirectCast(SqlFile.Run(cmd, True), SqliteDataReader)
                If bFirst Then
                    Dim schema = r.GetSchemaTable()
                    For i = 0 To r.FieldCount - 1
                        Dim strTable = schema.Rows(i)("BaseTableName").ToString()
                        If r.GetName(i).StartsWith("__rid") Then
                            m_tables.Add(strTable)
                            Continue For
                        End If
                        Dim cols = If(strTable = "", Nothing, m_file.Table(strTable))
                        Dim strColumn = schema.Rows(i)("BaseColumnName").ToString()
                        Dim src = If(cols Is Nothing, Nothing, cols.Find(Function(c) c.Name.Equals(strColumn, StringComparison.OrdinalIgnoreCase)))
                        If src Is Nothing Then src = New Field(Nothing, r.GetName(i), r.GetDataTypeName(i), "", Nothing, 0)
                        m_fields.Add(src.Bind(Me, i, r.GetName(i)))
                    Next
                    For Each fld In m_fields
                        fld.TableIdx = m_tables.FindIndex(Function(t) t.Equals(fld.SourceTable, StringComparison.OrdinalIgnoreCase))
                    Next
                    m_fieldList = New DaoCollection(Of Field)(m_fields, Function(f) f.Name)
                End If
                While r.Read()
                    Dim v(m_fields.Count - 1) As Object
                    Dim ids(m_tables.Count - 1) As Object
                    For i = 0 To v.Length - 1
                        v(i) = Field.Convert(r.GetValue(i), m_fields(i).Type, m_fields(i).Name)
                    Next
                    For i = 0 To ids.Length - 1
                        ids(i) = r.GetValue(v.Length + i)
                    Next
                    m_rows.Add(New Row(v, ids))
                End While
            End Using
            If m_strTable IsNot Nothing Then m_lChanges = m_file.Changes()
            DropMem()
            MoveTo(0)
            m_nVisited = Math.Min(1, m_rows.Count)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property Fields As DaoCollection(Of Field)
            Get
                Return m_fieldList
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Not m_bDeleted AndAlso m_nPos >= m_rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return Not m_bDeleted AndAlso (m_nPos < 0 OrElse m_rows.Count = 0)
            End Get
        End Property

        Public ReadOnly Property NoMatch As Boolean
            Get
                Return m_bNoMatch
            End Get
        End Property

        ''' <summary>Exact for a table-type recordset; otherwise the rows visited so far.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return If(m_strTable Is Nothing, m_nVisited, m_rows.Count)
            End Get
        End Property

        ''' <summary>
        ''' After Close this stub still answers EOF and BOF as an empty recordset would, whereas DAO
        ''' raises an error on any use of a closed recordset.
        ''' </summary>
        Public Sub Close()
            DropMem()
            m_rows = New List(Of Row)
            m_nMode = 0
        End Sub

        Private Sub MoveTo(ByVal nPos As Integer)
            m_nMode = 0
            m_bDeleted = False
            m_nPos = Math.Max(-1, Math.Min(nPos, m_rows.Count))
            If m_nPos < m_rows.Count Then m_nVisited = Math.Max(m_nVisited, m_nPos + 1)
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw Fail("No current record.")
            MoveTo(If(m_bDeleted, m_nPos, m_nPos + 1))
        End Sub

        Public Sub MovePrevious()
            If BOF Then Throw Fail("No current record.")
            MoveTo(m_nPos - 1)
        End Sub

        Public Sub MoveFirst()
            If m_rows.Count = 0 Then Throw Fail("No current record.")
            MoveTo(0)
        End Sub

        ''' <summary>
        ''' Options is ignored in this stub; DAO accepts dbRunAsync here to run the move
        ''' asynchronously.
        ''' </summary>
        Public Sub MoveLast(Optional ByVal Options As Integer = 0)
            If m_rows.Count = 0 Then Throw Fail("No current record.")
            MoveTo(m_rows.Count - 1)
            m_nVisited = m_rows.Count
        End Sub

        Private Function Current() As Row
            If m_bDeleted Then Throw Fail("Record is deleted.")
            If BOF OrElse EOF Then Throw Fail("No current record.")
            Return m_rows(m_nPos)
        End Function

        Friend Function GetValue(ByVal i As Integer) As Object
            If m_nMode <> 0 Then Return m_buffer(i)
            Return Current().V(i)
        End Function

        Friend Sub SetValue(ByVal i As Integer, ByVal value As Object)
            If m_nMode = 0 Then Throw Fail("Field '" & m_fields(i).Name & "' can't be set without Edit or AddNew.")
            m_buffer(i) = Field.Convert(value, m_fields(i).Type, m_fields(i).Name)
            m_dirty(i) = True
        End Sub

        Public Sub Edit()
            m_buffer = DirectCast(Current().V.Clone(), Object())
            m_dirty = New Boolean(m_fields.Count - 1) {}
            m_nMode = 1
        End Sub

        ''' <summary>Fills in defaults and allocates the AutoNumber at once; Update inserts the row.</summary>
        Public Sub AddNew()
            If m_defaults Is Nothing Then
                Dim exprs = m_fields.ConvertAll(Function(f) If(f.Default, "NULL"))
                m_defaults = If(m_fields.Count = 0, New Object() {}, m_file.Rows("SELECT " & String.Join(", ", exprs))(0))
            End If
            m_buffer = New Object(m_fields.Count - 1) {}
            For i = 0 To m_fields.Count - 1
                m_buffer(i) = Field.Convert(m_defaults(i), m_fields(i).Type, m_fields(i).Name)
                If m_fields(i).IsCounter AndAlso m_fields(i).TableIdx >= 0 Then m_buffer(i) = m_file.NextCounter(m_fields(i).SourceTable, m_fields(i).Column)
            Next
            m_dirty = New Boolean(m_fields.Count - 1) {}
            If m_nMode <> 2 Then m_nSavedPos = If(m_bDeleted, -2, m_nPos)
            m_nMode = 2
        End Sub

        ''' <summary>
        ''' UpdateType and Force are both ignored in this stub, so there is no batch update; each
        ''' call writes at once, as DAO's dbUpdateRegular does.
        ''' </summary>
        Public Sub Update(Optional ByVal UpdateType As Object = Nothing, Optional ByVal Force As Object = Nothing)
            If m_nMode = 0 Then Throw Fail("Update without AddNew or Edit.")
            If m_nMode = 2 Then
                Dim row As New Row(m_buffer, New Object(m_tables.Count - 1) {})
                For t = 0 To m_tables.Count - 1
                    Dim cols As New List(Of String), values As New List(Of Object)
                    For i = 0 To m_fields.Count - 1
                        If m_fields(i).TableIdx = t AndAlso Not cols.Contains(JetSql.Q(m_fields(i).Column)) Then
                            cols.Add(JetSql.Q(m_fields(i).Column))
                            values.Add(m_buffer(i))
                        End If
                    Next
                    For Each fld In m_file.Table(m_tables(t))
                        If fld.IsCounter AndAlso Not cols.Contains(JetSql.Q(fld.Column)) Then
                            cols.Add(JetSql.Q(fld.Column))
                            values.Add(m_file.NextCounter(m_tables(t), fld.Column))
                        End If
                    Next
                    Dim marks As New List(Of String)
                    For i = 0 To values.Count - 1
                        marks.Add("@p" & i)
                    Next
                    m_file.Exec("INSERT INTO " & JetSql.Q(m_tables(t)) & " (" & String.Join(", ", cols) & ") VALUES (" & String.Join(", ", marks) & ")", values.ToArray())
                    row.Ids(t) = m_file.Rows("SELECT last_insert_rowid()")(0)(0)
                Next
                Dim bWasEnd = m_nSavedPos >= m_rows.Count
                m_rows.Add(row)
                m_nVisited += 1
                MemSync(row, False)
                MoveTo(If(bWasEnd, m_rows.Count, m_nSavedPos))
                If m_nSavedPos = -2 Then m_bDeleted = True
            Else
                Dim row = m_rows(m_nPos)
                For t = -1 To m_tables.Count - 1
                    Dim sets As New List(Of String), values As New List(Of Object)
                    For i = 0 To m_fields.Count - 1
                        If m_dirty(i) AndAlso m_fields(i).TableIdx = t Then
                            If t < 0 OrElse IsDBNull(row.Ids(t)) Then Throw Fail("Field '" & m_fields(i).Name & "' is not updatable.")
                            sets.Add(JetSql.Q(m_fields(i).Column) & " = @p" & values.Count)
                            values.Add(m_buffer(i))
                        End If
                    Next
                    If sets.Count > 0 Then
                        values.Add(row.Ids(t))
                        m_file.Exec("UPDATE " & JetSql.Q(m_tables(t)) & " SET " & String.Join(", ", sets) & " WHERE rowid = @p" & (values.Count - 1), values.ToArray())
                    End If
                Next
                row.V = m_buffer
                m_nMode = 0
                MemSync(row, False)
            End If
        End Sub

        ''' <summary>Deletes the current row from each of its base tables.</summary>
        Public Sub Delete()
            Dim row = Current()
            For t = 0 To m_tables.Count - 1
                If Not IsDBNull(row.Ids(t)) Then m_file.Exec("DELETE FROM " & JetSql.Q(m_tables(t)) & " WHERE rowid = @p0", row.Ids(t))
            Next
            m_rows.RemoveAt(m_nPos)
            MemSync(row, True)
            m_nMode = 0
            m_bDeleted = True
        End Sub

        ''' <summary>Table-type only: "PrimaryKey" is the table's key, any other name a column.</summary>
        Public Property Index As String
            Get
                Return m_strIndex
            End Get
            Set(ByVal value As String)
                If m_strTable Is Nothing Then Throw Fail("Index needs a table-type recordset.")
                Dim cols = m_file.Table(m_strTable)
                If String.Equals(value, "PrimaryKey", StringComparison.OrdinalIgnoreCase) Then
                    cols = cols.FindAll(Function(c) c.Pk > 0)
                    cols.Sort(Function(a, b) a.Pk.CompareTo(b.Pk))
                Else
                    ' Any column name is accepted as an index in this stub, while DAO takes only
                    ' the name of an index defined on the table.
                    cols = cols.FindAll(Function(c) c.Name.Equals(value, StringComparison.OrdinalIgnoreCase))
                End If
                If cols.Count = 0 Then Throw Fail("'" & value & "' isn't an index in table '" & m_strTable & "'.")
                m_strIndex = value
                m_indexCols = cols.ConvertAll(Function(c) JetSql.Q(c.Name))
                Reload()
            End Set
        End Property

        Private Sub Reload()
            Load("SELECT *, rowid AS __rid0 FROM " & JetSql.Q(m_strTable) & " ORDER BY " & String.Join(", ", m_indexCols) & ", rowid", Nothing)
        End Sub

        ''' <summary>Finds the first row in index order whose key equals Key; sees every change to the table.</summary>
        Public Sub Seek(ByVal Comparison As String, ByVal ParamArray Key() As Object)
            If m_indexCols Is Nothing Then Throw Fail("Seek needs a table-type recordset with its Index set.")
            ' Seek in this stub accepts only "=" and throws on any other comparison, unlike DAO,
            ' which also takes "<", "<=", ">" and ">=".
            If If(Comparison, "").Trim() <> "=" Then Throw Fail("Seek supports only the comparison '='.")
            If m_file.Changes() <> m_lChanges Then Reload()
            Dim conds As New List(Of String)
            For i = 0 To m_indexCols.Count - 1
                conds.Add(m_indexCols(i) & " = @p" & i)
            Next
            Dim hit = m_file.Rows("SELECT rowid FROM " & JetSql.Q(m_strTable) & " WHERE " & String.Join(" AND ", conds) & " ORDER BY " & String.Join(", ", m_indexCols) & ", rowid LIMIT 1", Key)
            m_bNoMatch = hit.Count = 0
            If m_bNoMatch Then
                MoveTo(m_rows.Count)
            Else
                MoveTo(m_rows.FindIndex(Function(r) r.Ids(0).Equals(hit(0)(0))))
            End If
        End Sub

        ''' <summary>
        ''' FindFirst and FindNext also work on a table-type recordset in this stub, while DAO
        ''' raises an error there and offers Seek instead.
        ''' </summary>
        Public Sub FindFirst(ByVal Criteria As String)
            Find(Criteria, 0)
        End Sub

        Public Sub FindNext(ByVal Criteria As String)
            Find(Criteria, If(m_bDeleted, m_nPos, m_nPos + 1))
        End Sub

        Private Sub Find(ByVal strCriteria As String, ByVal nStart As Integer)
            Dim keys = Matches(strCriteria)
            For p = Math.Max(0, nStart) To m_rows.Count - 1
                If keys.Contains(m_rows(p).Key) Then
                    MoveTo(p)
                    m_bNoMatch = False
                    Return
                End If
            Next
            m_bNoMatch = True
        End Sub

        ''' <summary>A recordset of this one's rows that match Filter, with the same Name.</summary>
        Public Function OpenRecordset(Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing) As Recordset
            ' Type and Options are ignored in this stub: the result always copies this recordset's
            ' loaded rows, keeping only those that match Filter.
            Dim rs = DirectCast(MemberwiseClone(), Recordset)
            rs.m_fields = m_fields.ConvertAll(Function(f) f.Bind(rs, f.Ordinal, f.Name))
            rs.m_fieldList = New DaoCollection(Of Field)(rs.m_fields, Function(f) f.Name)
            If Filter = "" Then
                rs.m_rows = New List(Of Row)(m_rows)
            Else
                Dim keys = Matches(Filter)
                rs.m_rows = m_rows.FindAll(Function(r) keys.Contains(r.Key))
            End If
            rs.m_strMem = Nothing
            rs.m_strTable = Nothing
            rs.Filter = ""
            rs.MoveTo(0)
            rs.m_nVisited = Math.Min(1, rs.m_rows.Count)
            Return rs
        End Function

        ''' <summary>Keys of the rows for which the Jet criteria hold, evaluated in an in-memory copy.</summary>
        Private Function Matches(ByVal strCriteria As String) As HashSet(Of Integer)
            If s_mem Is Nothing Then
                s_mem = New SqliteConnection("Data Source=:memory:")
                s_mem.Open()
            End If
            If m_strMem Is Nothing Then
                s_nMem += 1
                m_strMem = "r" & s_nMem
                Dim cols As New List(Of String)
                For Each fld In m_fields
                    Dim strType = If(fld.Type = DataTypeEnum.dbText OrElse fld.Type = DataTypeEnum.dbMemo, " TEXT COLLATE NOCASE", If(fld.Type = 0 OrElse fld.Type = DataTypeEnum.dbDate, "", " NUMERIC"))
                    cols.Add(JetSql.Q(If(cols.Exists(Function(c) c.StartsWith(JetSql.Q(fld.Name) & " ", StringComparison.OrdinalIgnoreCase)), "__" & fld.Ordinal, fld.Name)) & strType)
                Next
                MemExec("CREATE TABLE " & m_strMem & " (__k INTEGER PRIMARY KEY" & If(cols.Count > 0, ", ", "") & String.Join(", ", cols) & ")")
                MemExec("BEGIN")
                For Each r In m_rows
                    MemSync(r, False)
                Next
                MemExec("COMMIT")
            End If
            Dim keys As New HashSet(Of Integer)
            Using cmd = s_mem.CreateCommand()
                cmd.CommandText = "SELECT __k FROM " & m_strMem & " WHERE " & JetSql.Sql(JetSql.Translate(JetSql.Tokenize(strCriteria), Nothing))
                Using r = DirectCast(SqlFile.Run(cmd, True, strCriteria), SqliteDataReader)
                    While r.Read()
                        keys.Add(r.GetInt32(0))
                    End While
                End Using
            End Using
            Return keys
        End Function

        Private Sub MemSync(ByVal row As Row, ByVal bDeleteOnly As Boolean)
            If m_strMem Is Nothing Then Return
            MemExec("DELETE FROM " & m_strMem & " WHERE __k = " & row.Key)
            If bDeleteOnly Then Return
            Dim values As New List(Of Object)(row.V)
            values.Insert(0, row.Key)
            MemExec("INSERT INTO " & m_strMem & " VALUES (" & String.Join(", ", values.ConvertAll(Function(v) "?")) & ")", values)
        End Sub

        Private Sub DropMem()
            If m_strMem IsNot Nothing Then MemExec("DROP TABLE " & m_strMem)
            m_strMem = Nothing
        End Sub

        Private Shared Sub MemExec(ByVal strSql As String, Optional ByVal values As List(Of Object) = Nothing)
            Using cmd = s_mem.CreateCommand()
                cmd.CommandText = strSql
                If values IsNot Nothing Then
                    For Each v In values
                        cmd.Parameters.Add(New SqliteParameter With {.Value = SqlFile.ToDb(v)})
                    Next
                End If
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    ''' <summary>A column of a table, or of a recordset, where Value reads and writes the current row.</summary>
    Public Class Field
        Private ReadOnly m_file As SqlFile
        Private ReadOnly m_strName As String
        Private ReadOnly m_strDecl As String
        Private m_rs As Recordset
        Friend Ordinal As Integer
        Friend TableIdx As Integer = -1
        Friend Column As String
        Friend [Default] As String
        Friend ReadOnly Pk As Integer

        Friend Sub New(ByVal f As SqlFile, ByVal strName As String, ByVal strDecl As String, ByVal strTable As String, ByVal strDefault As String, ByVal nPk As Integer)
            m_file = f
            m_strName = strName
            Column = strName
            m_strDecl = If(strDecl, "").Trim().ToUpperInvariant()
            SourceTable = strTable
            [Default] = strDefault
            Pk = nPk
        End Sub

        ''' <summary>This column as field i of a recordset, under the name the recordset gives it.</summary>
        Friend Function Bind(ByVal rs As Recordset, ByVal i As Integer, ByVal strName As String) As Field
            Dim fld As New Field(m_file, strName, m_strDecl, SourceTable, [Default], Pk)
            fld.m_rs = rs
            fld.Ordinal = i
            fld.TableIdx = TableIdx
            fld.Column = Column
            Return fld
        End Function

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property SourceTable As String

        Friend ReadOnly Property IsCounter As Boolean
            Get
                Return m_strDecl.StartsWith("COUNTER")
            End Get
        End Property

        ''' <summary>The DataTypeEnum number of the declared Access type; 0 for an expression.</summary>
        Public ReadOnly Property Type As Short
            Get
                Dim strType = m_strDecl.Split("("c)(0).Trim()
                Select Case strType
                    Case "TEXT" : Return DataTypeEnum.dbText
                    Case "MEMO" : Return DataTypeEnum.dbMemo
                    Case "YESNO", "BIT" : Return DataTypeEnum.dbBoolean
                    Case "BYTE" : Return DataTypeEnum.dbByte
                    Case "SHORT" : Return DataTypeEnum.dbInteger
                    Case "LONG", "COUNTER" : Return DataTypeEnum.dbLong
                    Case "SINGLE" : Return DataTypeEnum.dbSingle
                    Case "DOUBLE" : Return DataTypeEnum.dbDouble
                    Case "DATETIME" : Return DataTypeEnum.dbDate
                    Case "CURRENCY" : Return DataTypeEnum.dbCurrency
                End Select
                ' Any declaration not listed above gives 0 in this stub, whereas DAO reports a
                ' data type for every field.
                Return 0
            End Get
        End Property

        ''' <summary>The n of TEXT(n) (255 without one); 0 for other types.</summary>
        Public ReadOnly Property Size As Integer
            Get
                ' Size is 0 in this stub for every type but Text, while DAO gives the byte size of
                ' fixed-size types, such as 4 for a Long.
                If Type <> DataTypeEnum.dbText Then Return 0
                Dim parts = m_strDecl.Split("("c, ")"c)
                Return If(parts.Length > 1, CInt(Val(parts(1))), 255)
            End Get
        End Property

        Public Property Value As Object
            Get
                If m_rs Is Nothing Then Throw Fail("Field '" & m_strName & "' belongs to no recordset.")
                Return m_rs.GetValue(Ordinal)
            End Get
            Set(ByVal value As Object)
                If m_rs Is Nothing Then Throw Fail("Field '" & m_strName & "' belongs to no recordset.")
                m_rs.SetValue(Ordinal, value)
            End Set
        End Property

        ''' <summary>A Jet expression; setting it rewrites the column's DEFAULT in the file.</summary>
        Public Property DefaultValue As Object
            Get
                Return If([Default], "")
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is Field Then value = DirectCast(value, Field).Value
                If m_rs IsNot Nothing OrElse SourceTable = "" Then Throw Fail("DefaultValue can be set only on a TableDef's field.")
                [Default] = JetSql.Sql(JetSql.Translate(JetSql.Tokenize(CStr(value)), Nothing))
                m_file.SetDefault(SourceTable, Column, [Default])
            End Set
        End Property

        ''' <summary>A value as DAO gives it for a field of this type; DBNull for Null.</summary>
        Friend Shared Function Convert(ByVal v As Object, ByVal nType As Short, ByVal strName As String) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            Try
                Select Case nType
                    Case DataTypeEnum.dbBoolean : Return CBool(v)
                    Case DataTypeEnum.dbByte : Return CByte(v)
                    Case DataTypeEnum.dbInteger : Return CShort(v)
                    Case DataTypeEnum.dbLong : Return CInt(v)
                    Case DataTypeEnum.dbCurrency : Return CDec(v)
                    Case DataTypeEnum.dbSingle : Return CSng(v)
                    Case DataTypeEnum.dbDouble : Return CDbl(v)
                    Case DataTypeEnum.dbDate : Return CDate(v)
                    Case DataTypeEnum.dbText, DataTypeEnum.dbMemo : Return CStr(v)
                End Select
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Throw Fail("Data type conversion error: '" & CStr(v) & "' does not fit field '" & strName & "'.")
            End Try
            If TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue Then Return CInt(v)
            Return v
        End Function
    End Class

End Namespace
