' Stand-in for DAO (Microsoft.Office.Interop.Access.Dao), the Access database engine's object
' library, which does not exist on this machine. Only the members the two parts call; the work is
' done on SQLite files through Mono.Data.Sqlite. A database file of any name is an SQLite file;
' Jet SQL is translated to SQLite (JetSql.vb), saved queries live in the table MSysQueries.
Imports System.IO

Namespace Microsoft.Office.Interop.Access.Dao

    Public Enum RecordsetTypeEnum
        dbOpenTable = 1
        dbOpenDynaset = 2
        dbOpenSnapshot = 4
        dbOpenForwardOnly = 8
    End Enum

    Public Enum RecordsetOptionEnum
        dbAppendOnly = 8
        dbReadOnly = 4
    End Enum

    Public Enum UpdateTypeEnum
        dbUpdateRegular = 1
    End Enum

    Public Enum DataTypeEnum
        dbBoolean = 1
        dbByte = 2
        dbInteger = 3
        dbLong = 4
        dbCurrency = 5
        dbSingle = 6
        dbDouble = 7
        dbDate = 8
        dbText = 10
        dbMemo = 12
    End Enum

    ''' <summary>
    ''' Opens databases; every Database on one file shares that file's connection, and a transaction
    ''' covers every file open on the engine, including one opened while it runs.
    ''' </summary>
    Public Class DBEngine
        Private ReadOnly m_files As New Dictionary(Of String, SqlFile)
        Private m_bInTrans As Boolean

        ''' <summary>
        ''' Exclusive is ignored, so the file is never locked against other users; DAO opens the
        ''' database for exclusive use when it is True.
        ''' </summary>
        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Exclusive As Object = False) As Database
            Dim strPath = SqlFile.FixPath(Name)
            If Not File.Exists(strPath) Then Throw Fail("Could not find file '" & Name & "'.")
            strPath = Path.GetFullPath(strPath)
            Dim f As SqlFile = Nothing
            If Not m_files.TryGetValue(strPath, f) Then
                f = New SqlFile(strPath)
                m_files(strPath) = f
                If m_bInTrans Then
                    f.Exec("BEGIN")
                    f.InTrans = True
                End If
            End If
            f.Users += 1
            Return New Database(Me, Name, f)
        End Function

        ''' <summary>Writes a compacted copy of SrcName to DstName, which must not exist.</summary>
        Public Sub CompactDatabase(ByVal SrcName As String, ByVal DstName As String)
            Dim strSrc = SqlFile.FixPath(SrcName)
            If Not File.Exists(strSrc) Then Throw Fail("Could not find file '" & SrcName & "'.")
            Dim f As New SqlFile(Path.GetFullPath(strSrc))
            Try
                f.Exec("VACUUM INTO @p0", Path.GetFullPath(SqlFile.FixPath(DstName)))
            Finally
                f.Cn.Close()
            End Try
        End Sub

        Public ReadOnly Property Workspaces(ByVal Index As Object) As Workspace
            Get
                ' Index is ignored: every call gives a new workspace on this same engine. DAO
                ' raises an error for an index that names no workspace.
                Return New Workspace(Me)
            End Get
        End Property

        Friend Sub Release(ByVal f As SqlFile)
            f.Users -= 1
            CloseUnused(f)
        End Sub

        Private Sub CloseUnused(ByVal f As SqlFile)
            If f.Users = 0 AndAlso Not f.InTrans Then
                f.Cn.Close()
                m_files.Remove(f.Key)
            End If
        End Sub

        Friend Sub BeginTrans()
            ' A second BeginTrans throws here. Jet in DAO allows transactions to be nested several
            ' levels deep. Every workspace also shares the one engine-wide transaction, while DAO
            ' keeps a separate transaction for each workspace.
            If m_bInTrans Then Throw Fail("A transaction is already open.")
            For Each f In m_files.Values
                f.Exec("BEGIN")
                f.InTrans = True
            Next
            m_bInTrans = True
        End Sub

        Friend Sub EndTrans(ByVal strSql As String)
            If Not m_bInTrans Then Throw Fail("There is no open transaction to " & strSql.ToLowerInvariant() & ".")
            m_bInTrans = False
            For Each f In New List(Of SqlFile)(m_files.Values)
                If f.InTrans Then
                    f.InTrans = False
                    f.Forget()
                    f.Exec(strSql)
                    CloseUnused(f)
                End If
            Next
        End Sub
    End Class

    Public Class Workspace
        Private ReadOnly m_engine As DBEngine

        Friend Sub New(ByVal engine As DBEngine)
            m_engine = engine
        End Sub

        Public Sub BeginTrans()
            m_engine.BeginTrans()
        End Sub

        Public Sub CommitTrans()
            m_engine.EndTrans("COMMIT")
        End Sub

        Public Sub Rollback()
            m_engine.EndTrans("ROLLBACK")
        End Sub
    End Class

    Public Class Database
        Private ReadOnly m_engine As DBEngine
        Private ReadOnly m_strName As String
        Private m_file As SqlFile

        Friend Sub New(ByVal engine As DBEngine, ByVal strName As String, ByVal f As SqlFile)
            m_engine = engine
            m_strName = strName
            m_file = f
        End Sub

        ''' <summary>The path as it was passed to OpenDatabase.</summary>
        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Friend ReadOnly Property File As SqlFile
            Get
                If m_file Is Nothing Then Throw Fail("The database '" & m_strName & "' is closed.")
                Return m_file
            End Get
        End Property

        Public Sub Close()
            If m_file IsNot Nothing Then m_engine.Release(m_file)
            m_file = Nothing
        End Sub

        ''' <summary>A table name (table-type unless Type says otherwise), a saved query or SQL.</summary>
        Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As RecordsetTypeEnum = 0, Optional ByVal Options As RecordsetOptionEnum = 0) As Recordset
            Return New Recordset(Me, Name, Type, Options, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Options is ignored, so flags such as dbFailOnError change nothing here.
        ''' </summary>
        Public Sub Execute(ByVal Query As String, Optional ByVal Options As Object = Nothing)
            JetSql.Run(File, Query, Nothing, Nothing)
        End Sub

        Public ReadOnly Property TableDefs As DaoCollection(Of TableDef)
            Get
                Dim lst As New List(Of TableDef)
                For Each strTable In File.TableNames()
                    lst.Add(New TableDef(Me, strTable))
                Next
                Return New DaoCollection(Of TableDef)(lst, Function(t) t.Name)
            End Get
        End Property

        Public ReadOnly Property QueryDefs As QueryDefs
            Get
                Dim lst As New List(Of QueryDef)
                For Each kv In File.Queries()
                    lst.Add(New QueryDef(Me, kv.Key, kv.Value))
                Next
                Return New QueryDefs(Me, lst)
            End Get
        End Property

        ''' <summary>Saves the query in MSysQueries unless Name is "" (a temporary query).</summary>
        Public Function CreateQueryDef(ByVal Name As String, ByVal SQLText As String) As QueryDef
            If Name <> "" Then
                File.Exec("CREATE TABLE IF NOT EXISTS MSysQueries (Name TEXT(255) COLLATE NOCASE PRIMARY KEY, SQL MEMO)")
                File.Exec("INSERT INTO MSysQueries (Name, SQL) VALUES (@p0, @p1)", Name, SQLText)
                File.Forget()
            End If
            Return New QueryDef(Me, Name, SQLText)
        End Function
    End Class

    ''' <summary>Fields, TableDefs, QueryDefs and Parameters: by name, by index or by a Field holding the name.</summary>
    Public Class DaoCollection(Of T)
        Implements IEnumerable

        Friend ReadOnly m_items As List(Of T)
        Private ReadOnly m_name As Func(Of T, String)

        Friend Sub New(ByVal items As List(Of T), ByVal name As Func(Of T, String))
            m_items = items
            m_name = name
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                If TypeOf Index Is Field Then Index = DirectCast(Index, Field).Value
                If TypeOf Index Is String Then
                    Dim strName = JetSql.Bare(CStr(Index))
                    Dim i = m_items.FindIndex(Function(x) String.Equals(m_name(x), strName, StringComparison.OrdinalIgnoreCase))
                    If i >= 0 Then Return m_items(i)
                ElseIf IsNumeric(Index) AndAlso CDbl(Index) >= 0 AndAlso CDbl(Index) < m_items.Count Then
                    Return m_items(CInt(Index))
                End If
                Throw Fail("Item not found in this collection: '" & Convert.ToString(Index) & "'.")
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function
    End Class

    Public Class QueryDefs
        Inherits DaoCollection(Of QueryDef)
        Private ReadOnly m_db As Database

        Friend Sub New(ByVal db As Database, ByVal items As List(Of QueryDef))
            MyBase.New(items, Function(q) q.Name)
            m_db = db
        End Sub

        Public Sub Delete(ByVal Name As String)
            If m_db.File.Exec("DELETE FROM MSysQueries WHERE Name = @p0", Name) = 0 Then Throw Fail("Item not found in this collection: '" & Name & "'.")
            m_db.File.Forget()
        End Sub
    End Class

    Public Class TableDef
        Private ReadOnly m_db As Database
        Private ReadOnly m_strName As String

        Friend Sub New(ByVal db As Database, ByVal strName As String)
            m_db = db
            m_strName = strName
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        ''' <summary>Neither system nor hidden: TableDefs lists no MSys* or sqlite_* table.</summary>
        Public ReadOnly Property Attributes As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return CInt(m_db.File.Rows("SELECT count(*) FROM " & JetSql.Q(m_strName))(0)(0))
            End Get
        End Property

        Public ReadOnly Property Fields As DaoCollection(Of Field)
            Get
                Return New DaoCollection(Of Field)(m_db.File.Table(m_strName), Function(f) f.Name)
            End Get
        End Property

        Public Function OpenRecordset(Optional ByVal Type As RecordsetTypeEnum = 0, Optional ByVal Options As RecordsetOptionEnum = 0) As Recordset
            Return m_db.OpenRecordset(m_strName, Type, Options)
        End Function
    End Class

    ''' <summary>
    ''' A saved or temporary query. Its parameters are the names of its PARAMETERS clause, then the
    ''' bracketed names that are no table, column, query or alias; they bind by name or position.
    ''' </summary>
    Public Class QueryDef
        Private ReadOnly m_db As Database
        Private ReadOnly m_strName As String
        Private ReadOnly m_strSql As String
        Private m_params As DaoCollection(Of Parameter)

        Friend Sub New(ByVal db As Database, ByVal strName As String, ByVal strSql As String)
            m_db = db
            m_strName = strName
            m_strSql = strSql
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Public ReadOnly Property Parameters As DaoCollection(Of Parameter)
            Get
                If m_params Is Nothing Then
                    m_params = New DaoCollection(Of Parameter)(JetSql.ParameterNames(m_db.File, m_strSql).ConvertAll(Function(s) New Parameter(s)), Function(p) p.Name)
                End If
                Return m_params
            End Get
        End Property

        Public Function OpenRecordset(Optional ByVal Type As RecordsetTypeEnum = 0, Optional ByVal Options As RecordsetOptionEnum = 0) As Recordset
            Return New Recordset(m_db, m_strSql, Type, Options, Parameters.m_items, If(m_strName = "", m_strSql, m_strName))
        End Function

        ''' <summary>
        ''' Options is ignored here as in Database.Execute. Parameter values are read at the moment
        ''' Execute is called.
        ''' </summary>
        Public Sub Execute(Optional ByVal Options As Object = Nothing)
            JetSql.Run(m_db.File, m_strSql, Parameters.m_items.ConvertAll(Function(p) p.Name), Parameters.m_items.ConvertAll(Function(p) p.Value))
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Parameter
        Private ReadOnly m_strName As String

        Friend Sub New(ByVal strName As String)
            m_strName = strName
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_strName
            End Get
        End Property

        Public Property Value As Object
    End Class

End Namespace
