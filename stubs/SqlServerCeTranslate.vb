' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: translation of the SQL CE
' dialect into SQLite. Written for this project (not the vendor's code).
'
' The text is split into tokens and each statement is rebuilt for SQLite, knowing the SQL CE type of
' every column (kept as the declared type of the SQLite column, e.g. "uniqueidentifier ROWGUIDCOL",
' "national character varying (40)", "int IDENTITY (1, 1)"). What it changes:
'  - CREATE TABLE: ROWGUIDCOL / IDENTITY kept in the declared type, DEFAULT NEWID() and GETDATE() as
'    SQLite expressions, IDENTITY filled by a trigger, text and GUID columns compare without case.
'  - a string literal or parameter met with a column (=, <, IN, BETWEEN, INSERT VALUES, UPDATE SET)
'    is stored as that column keeps its values: datetime 'yyyy-MM-dd HH:mm:ss' (from 'MM-dd-yyyy',
'    'H:m', ...), uniqueidentifier upper case, bit 0/1 (-1 is true).
'  - "+" between strings becomes "||"; CONVERT/CAST, NEWID, GETDATE, ISNULL, LEN, CHARINDEX,
'    DATEPART/DATEADD/DATEDIFF, YEAR/MONTH/DAY, TOP n, @@IDENTITY.
'  - each SELECT column gets the SQL CE type of its expression, so the reader types its values.

Imports System.Globalization
Imports System.Text
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    ''' <summary>A parameter a translated statement binds: by position ("?") or by name ("@x").</summary>
    Public Class SqlCeParamRef
        ''' <summary>Index among the command's parameters for "?" (-1 for a named one).</summary>
        Public Position As Integer = -1
        ''' <summary>Name for "@x" (without the "@"); "@@IDENTITY" for the last identity value.</summary>
        Public Name As String = ""
        ''' <summary>Name the SQLite statement uses.</summary>
        Public SqliteName As String = ""
        ''' <summary>SQL CE type of the column the value meets, if known (how the value is stored).</summary>
        Public TargetType As String = ""
    End Class

    ''' <summary>One SQLite statement of a translated command.</summary>
    Public Class SqlCeStatement
        Public Sql As String = ""
        Public Params As New List(Of SqlCeParamRef)
        ''' <summary>True when the statement gives rows (SELECT).</summary>
        Public IsQuery As Boolean
        ''' <summary>True for INSERT, UPDATE and DELETE (counted in RecordsAffected).</summary>
        Public CountsRows As Boolean
        ''' <summary>SQL CE type of each result column ("" where the declared type tells it).</summary>
        Public ColumnTypes As New List(Of String)
        ''' <summary>For each result column, the table column it shows (Nothing for an expression).</summary>
        Public ColumnSources As New List(Of SqlCeTranslator.SourceColumn)
        ''' <summary>After an INSERT into a table with an IDENTITY column: reads the new value.</summary>
        Public IdentitySql As String = ""
    End Class

    Public NotInheritable Class SqlCeTranslator

#Region "Public helpers"

        ''' <summary>A column of a table (or of a SELECT's result) with its SQL CE type.</summary>
        Public Class SourceColumn
            Public Name As String = ""
            Public Table As String = ""
            Public CeType As String = ""
            Public Declared As String = ""
            ''' <summary>Length of nvarchar(n) and the like; -1 when the type has none.</summary>
            Public Size As Integer = -1
            Public NotNull As Boolean
            ''' <summary>In DescribeSelect: the name the SELECT gives the column (its alias, if any).</summary>
            Public ResultName As String = ""
            Public IsKey As Boolean
            Public IsRowGuid As Boolean
            Public IsIdentity As Boolean
        End Class

        ''' <summary>The table a SELECT reads and its result columns that are columns of that table.</summary>
        Public Class SelectSource
            Public Table As String = ""
            Public Columns As New List(Of SourceColumn)
        End Class

        ''' <summary>Translates SQL CE text (one statement or several separated by ";") into SQLite
        ''' statements. conn gives the tables' column types (may be Nothing: types unknown).</summary>
        Public Shared Function Translate(ByVal sql As String, ByVal conn As SqlCeConnection) As List(Of SqlCeStatement)
            Dim t As New SqlCeTranslator(sql, SchemaOf(conn))
            Return t.TranslateAll()
        End Function

        ''' <summary>The table a SELECT reads and the result columns taken from it (for the command builder).</summary>
        Public Shared Function DescribeSelect(ByVal sql As String, ByVal conn As SqlCeConnection) As SelectSource
            Dim t As New SqlCeTranslator(sql, SchemaOf(conn))
            t.TranslateAll()
            If t.m_FirstSelect Is Nothing OrElse t.m_FirstSelect.MainTable = "" Then
                Throw New InvalidOperationException("Dynamic SQL generation is not supported against a SelectCommand that does not return a base table.")
            End If
            Dim res As New SelectSource()
            res.Table = t.m_FirstSelect.MainTable
            For i As Integer = 0 To t.m_FirstSelect.Sources.Count - 1
                Dim c As SourceColumn = t.m_FirstSelect.Sources(i)
                If c Is Nothing OrElse Not String.Equals(c.Table, res.Table, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim copy As New SourceColumn()
                copy.Name = c.Name
                copy.ResultName = t.m_FirstSelect.Names(i)
                copy.Table = c.Table
                copy.Size = c.Size
                copy.NotNull = c.NotNull
                copy.CeType = c.CeType
                copy.Declared = c.Declared
                copy.IsKey = c.IsKey
                copy.IsRowGuid = c.IsRowGuid
                copy.IsIdentity = c.IsIdentity
                res.Columns.Add(copy)
            Next
            Return res
        End Function

        ''' <summary>The columns of each table of the connection's database (table name, any case).</summary>
        Public Shared Function TableColumns(ByVal conn As SqlCeConnection, ByVal table As String) As List(Of SourceColumn)
            Dim s As Schema = SchemaOf(conn)
            Dim cols As List(Of SourceColumn) = Nothing
            If s IsNot Nothing AndAlso s.Tables.TryGetValue(table, cols) Then Return cols
            Return Nothing
        End Function

        ''' <summary>SQLite expression giving a new upper-case GUID text (NEWID()).</summary>
        Public Const NewIdSql As String =
            "(hex(randomblob(4)) || '-' || hex(randomblob(2)) || '-4' || substr(hex(randomblob(2)), 2) || '-' || " &
            "substr('89AB', 1 + (abs(random()) % 4), 1) || substr(hex(randomblob(2)), 2) || '-' || hex(randomblob(6)))"

        Public Const GetDateSql As String = "strftime('%Y-%m-%d %H:%M:%S', 'now', 'localtime')"

#End Region

#Region "Schema"

        Friend Class Schema
            Public Version As Long = -1
            Public Tables As New Dictionary(Of String, List(Of SourceColumn))(StringComparer.OrdinalIgnoreCase)
            Public TableNames As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        End Class

        Private Shared Function SchemaOf(ByVal conn As SqlCeConnection) As Schema
            If conn Is Nothing OrElse conn.State <> ConnectionState.Open Then Return New Schema()
            Dim sc As SqliteConnection = conn.SqliteConnection
            Dim version As Long
            Using cmd As SqliteCommand = sc.CreateCommand()
                cmd.CommandText = "PRAGMA schema_version"
                version = Convert.ToInt64(cmd.ExecuteScalar())
            End Using
            Dim cached As Schema = TryCast(conn.SchemaCache, Schema)
            If cached IsNot Nothing AndAlso cached.Version = version Then Return cached
            Dim s As New Schema()
            s.Version = version
            Dim names As New List(Of String)
            Using cmd As SqliteCommand = sc.CreateCommand()
                cmd.CommandText = "SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'"
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        names.Add(r.GetString(0))
                    End While
                End Using
            End Using
            For Each n As String In names
                Dim cols As New List(Of SourceColumn)
                Using cmd As SqliteCommand = sc.CreateCommand()
                    cmd.CommandText = "PRAGMA table_info(""" & n.Replace("""", """""") & """)"
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim c As New SourceColumn()
                            c.Name = Convert.ToString(r("name"))
                            c.Declared = Convert.ToString(r("type"))
                            c.CeType = SqlCeTypes.CeTypeOfDeclared(c.Declared)
                            c.IsKey = Convert.ToInt64(r("pk")) > 0
                            c.Table = n
                            c.NotNull = Convert.ToInt64(r("notnull")) <> 0 OrElse c.IsKey
                            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(c.Declared, "\(\s*(\d+)")
                            If m.Success AndAlso Not c.Declared.ToUpperInvariant().Contains("IDENTITY") Then c.Size = CInt(m.Groups(1).Value)
                            Dim up As String = c.Declared.ToUpperInvariant()
                            c.IsRowGuid = up.Contains("ROWGUIDCOL")
                            c.IsIdentity = up.Contains("IDENTITY")
                            cols.Add(c)
                        End While
                    End Using
                End Using
                s.Tables(n) = cols
                s.TableNames(n) = n
            Next
            conn.SchemaCache = s
            Return s
        End Function

#End Region

#Region "Tokens"

        Private Enum TK
            Ident
            Str
            Num
            Blob
            Param
            Op
            EOF
        End Enum

        Private Class Tok
            Public Kind As TK
            Public Text As String = ""      ' as written
            Public Value As String = ""     ' identifier unquoted, string unescaped, operator
            Public Quoted As Boolean        ' [x] or "x": never a keyword

            Public Function IsKw(ByVal ParamArray words As String()) As Boolean
                If Kind <> TK.Ident OrElse Quoted Then Return False
                For Each w As String In words
                    If String.Equals(Value, w, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            End Function

            Public Function IsOp(ByVal ParamArray ops As String()) As Boolean
                If Kind <> TK.Op Then Return False
                For Each o As String In ops
                    If Value = o Then Return True
                Next
                Return False
            End Function
        End Class

        Private Shared Function Tokenize(ByVal s As String) As List(Of Tok)
            Dim list As New List(Of Tok)
            Dim i As Integer = 0
            Dim n As Integer = s.Length
            While i < n
                Dim c As Char = s(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                    Continue While
                End If
                If c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                    While i < n AndAlso s(i) <> vbLf
                        i += 1
                    End While
                    Continue While
                End If
                If c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                    Dim e As Integer = s.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    i = If(e < 0, n, e + 2)
                    Continue While
                End If
                Dim t As New Tok()
                Dim start As Integer = i
                If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso s(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1
                    i += 1
                    Dim sb As New StringBuilder()
                    While True
                        If i >= n Then Throw New SqlCeException("There was an error parsing the query. [ Token line number = 1, Token in error = unclosed quotation mark ]", 25501, Nothing)
                        If s(i) = "'"c Then
                            If i + 1 < n AndAlso s(i + 1) = "'"c Then
                                sb.Append("'"c)
                                i += 2
                                Continue While
                            End If
                            i += 1
                            Exit While
                        End If
                        sb.Append(s(i))
                        i += 1
                    End While
                    t.Kind = TK.Str
                    t.Value = sb.ToString()
                ElseIf c = "["c OrElse c = """"c OrElse c = "`"c Then
                    Dim close As Char = If(c = "["c, "]"c, c)
                    i += 1
                    Dim sb As New StringBuilder()
                    While i < n
                        If s(i) = close Then
                            If i + 1 < n AndAlso s(i + 1) = close Then
                                sb.Append(close)
                                i += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        sb.Append(s(i))
                        i += 1
                    End While
                    i += 1
                    t.Kind = TK.Ident
                    t.Quoted = True
                    t.Value = sb.ToString()
                ElseIf c = "0"c AndAlso i + 1 < n AndAlso (s(i + 1) = "x"c OrElse s(i + 1) = "X"c) Then
                    i += 2
                    While i < n AndAlso Uri.IsHexDigit(s(i))
                        i += 1
                    End While
                    t.Kind = TK.Blob
                    t.Value = s.Substring(start + 2, i - start - 2)
                    If t.Value.Length Mod 2 = 1 Then t.Value = "0" & t.Value
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(s(i + 1))) Then
                    While i < n AndAlso (Char.IsDigit(s(i)) OrElse s(i) = "."c)
                        i += 1
                    End While
                    If i < n AndAlso (s(i) = "e"c OrElse s(i) = "E"c) AndAlso i + 1 < n AndAlso
                       (Char.IsDigit(s(i + 1)) OrElse ((s(i + 1) = "-"c OrElse s(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(s(i + 2)))) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(s(i))
                            i += 1
                        End While
                    End If
                    t.Kind = TK.Num
                    t.Value = s.Substring(start, i - start)
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c OrElse s(i) = "#"c OrElse s(i) = "$"c)
                        i += 1
                    End While
                    t.Kind = TK.Ident
                    t.Value = s.Substring(start, i - start)
                ElseIf c = "?"c Then
                    i += 1
                    t.Kind = TK.Param
                    t.Value = "?"
                ElseIf c = "@"c OrElse c = ":"c AndAlso i + 1 < n AndAlso Char.IsLetter(s(i + 1)) Then
                    i += 1
                    If c = "@"c AndAlso i < n AndAlso s(i) = "@"c Then i += 1
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c OrElse s(i) = "#"c OrElse s(i) = "$"c)
                        i += 1
                    End While
                    t.Kind = TK.Param
                    t.Value = s.Substring(start, i - start)
                Else
                    Dim two As String = If(i + 1 < n, s.Substring(i, 2), "")
                    If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "!<" OrElse two = "!>" OrElse two = "||" Then
                        t.Value = two
                        i += 2
                    Else
                        t.Value = c.ToString()
                        i += 1
                    End If
                    t.Kind = TK.Op
                End If
                t.Text = s.Substring(start, i - start)
                list.Add(t)
            End While
            Dim eof As New Tok()
            eof.Kind = TK.EOF
            list.Add(eof)
            Return list
        End Function

#End Region

#Region "State"

        Private ReadOnly m_Toks As List(Of Tok)
        Private m_Pos As Integer
        Private ReadOnly m_Schema As Schema
        Private m_Stmt As SqlCeStatement
        Private m_Positional As Integer
        Private ReadOnly m_Scopes As New List(Of List(Of ScopeEntry))
        Private m_FirstSelect As SelectResult

        Private Class ScopeEntry
            Public AliasName As String = ""
            Public Table As String = ""
            Public Columns As List(Of SourceColumn)
        End Class

        ''' <summary>A translated expression, with what is needed to store a literal for a column.</summary>
        Private Class Ex
            Public Sql As String = ""
            Public Type As String = ""
            Public StrLit As String
            Public NumLit As String
            Public Param As SqlCeParamRef
            Public Column As SourceColumn
            Public ColumnName As String = ""

            Public Sub New(ByVal sql As String, Optional ByVal type As String = "")
                Me.Sql = sql
                Me.Type = type
            End Sub
        End Class

        Private Class SelectResult
            Public Sql As String = ""
            Public Types As New List(Of String)
            Public Names As New List(Of String)
            Public Sources As New List(Of SourceColumn)
            Public MainTable As String = ""
        End Class

        Private Sub New(ByVal sql As String, ByVal schema As Schema)
            m_Toks = Tokenize(If(sql, ""))
            m_Schema = If(schema, New Schema())
        End Sub

        Private Function Peek(Optional ByVal ahead As Integer = 0) As Tok
            Dim k As Integer = Math.Min(m_Pos + ahead, m_Toks.Count - 1)
            Return m_Toks(k)
        End Function

        Private Function Take() As Tok
            Dim t As Tok = m_Toks(m_Pos)
            If m_Pos < m_Toks.Count - 1 Then m_Pos += 1
            Return t
        End Function

        Private Function Accept(ByVal ParamArray words As String()) As Boolean
            If Peek().IsKw(words) Then
                Take()
                Return True
            End If
            Return False
        End Function

        Private Function AcceptOp(ByVal op As String) As Boolean
            If Peek().IsOp(op) Then
                Take()
                Return True
            End If
            Return False
        End Function

        Private Sub ExpectOp(ByVal op As String)
            If Not AcceptOp(op) Then Throw ParseError()
        End Sub

        Private Sub ExpectKw(ByVal kw As String)
            If Not Accept(kw) Then Throw ParseError()
        End Sub

        Private Function ParseError() As SqlCeException
            Dim t As Tok = Peek()
            Dim txt As String = If(t.Kind = TK.EOF, "<end of statement>", t.Text)
            Return New SqlCeException("There was an error parsing the query. [ Token line number = 1, Token in error = " & txt & " ]", 25501, Nothing)
        End Function

        Private Shared Function QuoteStr(ByVal s As String) As String
            Return "'" & s.Replace("'", "''") & "'"
        End Function

        Private Shared Function QuoteIdent(ByVal s As String) As String
            Return """" & s.Replace("""", """""") & """"
        End Function

        Private Shared Function IdentSql(ByVal t As Tok) As String
            If t.Quoted Then Return QuoteIdent(t.Value)
            Return t.Value
        End Function

        ''' <summary>Words that end an expression or a table name where an alias could stand.</summary>
        Private Shared ReadOnly Reserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "SELECT", "FROM", "WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "INNER", "LEFT",
            "RIGHT", "FULL", "CROSS", "JOIN", "ON", "AS", "AND", "OR", "NOT", "IS", "IN", "LIKE", "BETWEEN",
            "ASC", "DESC", "SET", "VALUES", "WITH", "OUTER", "INTO", "CASE", "WHEN", "THEN", "ELSE", "END",
            "NULL", "DEFAULT", "PRIMARY", "REFERENCES", "UNIQUE", "CHECK", "CONSTRAINT", "IDENTITY", "ROWGUIDCOL",
            "COLLATE", "ESCAPE", "BY", "LIMIT", "OFFSET", "DISTINCT", "TOP", "ALL", "FOREIGN", "KEY"}

#End Region

#Region "Statements"

        Private Function TranslateAll() As List(Of SqlCeStatement)
            Dim result As New List(Of SqlCeStatement)
            While Peek().Kind <> TK.EOF
                If AcceptOp(";") Then Continue While
                m_Stmt = New SqlCeStatement()
                m_Scopes.Clear()
                Dim extra As List(Of String) = Nothing
                Dim sql As String = TranslateStatement(extra)
                If Not AcceptOp(";") AndAlso Peek().Kind <> TK.EOF Then Throw ParseError()
                If sql IsNot Nothing Then
                    m_Stmt.Sql = sql
                    result.Add(m_Stmt)
                End If
                If extra IsNot Nothing Then
                    For Each x As String In extra
                        Dim st As New SqlCeStatement()
                        st.Sql = x
                        result.Add(st)
                    Next
                End If
            End While
            Return result
        End Function

        ''' <summary>One statement: its SQLite text (Nothing when it has nothing to do in SQLite).</summary>
        Private Function TranslateStatement(ByRef extra As List(Of String)) As String
            Dim t As Tok = Peek()
            If t.IsKw("SELECT") OrElse (t.IsOp("(") AndAlso Peek(1).IsKw("SELECT")) Then
                Dim r As SelectResult = TranslateSelect()
                m_Stmt.IsQuery = True
                m_Stmt.ColumnTypes = r.Types
                m_Stmt.ColumnSources = r.Sources
                If m_FirstSelect Is Nothing Then m_FirstSelect = r
                Return r.Sql
            End If
            If t.IsKw("INSERT") Then Return TranslateInsert()
            If t.IsKw("UPDATE") Then Return TranslateUpdate()
            If t.IsKw("DELETE") Then Return TranslateDelete()
            If t.IsKw("CREATE") Then
                If Peek(1).IsKw("TABLE") Then Return TranslateCreateTable(extra)
                If Peek(1).IsKw("INDEX", "UNIQUE", "CLUSTERED", "NONCLUSTERED") Then Return TranslateCreateIndex()
            End If
            If t.IsKw("DROP") AndAlso Peek(1).IsKw("INDEX") Then
                Take() : Take()
                Dim parts As List(Of Tok) = ParseDottedName()
                Return "DROP INDEX " & IdentSql(parts(parts.Count - 1))
            End If
            If t.IsKw("DROP") AndAlso Peek(1).IsKw("TABLE") Then
                Take() : Take()
                Return "DROP TABLE " & TableNameSql(ParseDottedName())
            End If
            If t.IsKw("ALTER") AndAlso Peek(1).IsKw("TABLE") Then Return TranslateAlter()
            If t.IsKw("SET") OrElse t.IsKw("USE") OrElse t.IsKw("PRINT") OrElse t.IsKw("GO") Then
                SkipToEnd()
                Return Nothing
            End If
            If t.IsKw("BEGIN") Then
                Take()
                Accept("TRAN", "TRANSACTION")
                SkipToEnd()
                Return "BEGIN"
            End If
            If t.IsKw("COMMIT", "ROLLBACK") Then
                Take()
                Accept("TRAN", "TRANSACTION", "WORK")
                SkipToEnd()
                Return t.Value.ToUpperInvariant()
            End If
            ' Anything else goes to SQLite as written.
            Dim sb As New StringBuilder()
            While Peek().Kind <> TK.EOF AndAlso Not Peek().IsOp(";")
                sb.Append(RawSql(Take())).Append(" ")
            End While
            Return sb.ToString().Trim()
        End Function

        Private Sub SkipToEnd()
            While Peek().Kind <> TK.EOF AndAlso Not Peek().IsOp(";")
                Take()
            End While
        End Sub

        Private Shared Function RawSql(ByVal t As Tok) As String
            Select Case t.Kind
                Case TK.Str : Return QuoteStr(t.Value)
                Case TK.Ident : Return IdentSql(t)
                Case TK.Blob : Return "X'" & t.Value & "'"
                Case Else : Return t.Text
            End Select
        End Function

        ''' <summary>[db].[dbo].[T] and the like: the parts.</summary>
        Private Function ParseDottedName() As List(Of Tok)
            Dim parts As New List(Of Tok)
            If Peek().Kind <> TK.Ident Then Throw ParseError()
            parts.Add(Take())
            While Peek().IsOp(".") AndAlso Peek(1).Kind = TK.Ident
                Take()
                parts.Add(Take())
            End While
            Return parts
        End Function

        Private Shared Function TableNameSql(ByVal parts As List(Of Tok)) As String
            Return IdentSql(parts(parts.Count - 1))
        End Function

        Private Function ColumnsOf(ByVal table As String) As List(Of SourceColumn)
            Dim cols As List(Of SourceColumn) = Nothing
            If m_Schema.Tables.TryGetValue(table, cols) Then Return cols
            Return New List(Of SourceColumn)
        End Function

        Private Function TableExists(ByVal table As String) As Boolean
            Return m_Schema.Tables.ContainsKey(table)
        End Function

        Private Shared Function FindColumn(ByVal cols As List(Of SourceColumn), ByVal name As String) As SourceColumn
            If cols Is Nothing Then Return Nothing
            For Each c As SourceColumn In cols
                If String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Return Nothing
        End Function

        Private Function ResolveColumn(ByVal qualifier As String, ByVal name As String) As SourceColumn
            For s As Integer = m_Scopes.Count - 1 To 0 Step -1
                For Each e As ScopeEntry In m_Scopes(s)
                    If qualifier <> "" AndAlso Not String.Equals(e.AliasName, qualifier, StringComparison.OrdinalIgnoreCase) AndAlso
                       Not String.Equals(e.Table, qualifier, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim c As SourceColumn = FindColumn(e.Columns, name)
                    If c IsNot Nothing Then Return c
                Next
            Next
            If qualifier <> "" AndAlso TableExists(qualifier) Then Return FindColumn(ColumnsOf(qualifier), name)
            For Each cols As List(Of SourceColumn) In m_Schema.Tables.Values
                Dim c As SourceColumn = FindColumn(cols, name)
                If c IsNot Nothing Then Return c
            Next
            Return Nothing
        End Function

        Private Function TranslateInsert() As String
            ExpectKw("INSERT")
            Accept("INTO")
            Dim tableParts As List(Of Tok) = ParseDottedName()
            Dim table As String = tableParts(tableParts.Count - 1).Value
            Dim tableCols As List(Of SourceColumn) = ColumnsOf(table)
            Dim scope As New List(Of ScopeEntry)
            scope.Add(New ScopeEntry() With {.Table = table, .Columns = tableCols})
            m_Scopes.Add(scope)
            Dim sb As New StringBuilder("INSERT INTO ")
            sb.Append(TableNameSql(tableParts))
            Dim targets As New List(Of String)
            If Peek().IsOp("(") AndAlso Not Peek(1).IsKw("SELECT") Then
                Take()
                Dim names As New List(Of String)
                Do
                    Dim parts As List(Of Tok) = ParseDottedName()
                    Dim colTok As Tok = parts(parts.Count - 1)
                    names.Add(IdentSql(colTok))
                    Dim c As SourceColumn = FindColumn(tableCols, colTok.Value)
                    targets.Add(If(c Is Nothing, "", c.CeType))
                Loop While AcceptOp(",")
                ExpectOp(")")
                sb.Append(" (").Append(String.Join(", ", names.ToArray())).Append(")")
            Else
                For Each c As SourceColumn In tableCols
                    If Not c.IsIdentity Then targets.Add(c.CeType)
                Next
                If tableCols.Exists(Function(c) c.IsIdentity) Then
                    Dim names As New List(Of String)
                    For Each c As SourceColumn In tableCols
                        If Not c.IsIdentity Then names.Add(QuoteIdent(c.Name))
                    Next
                    sb.Append(" (").Append(String.Join(", ", names.ToArray())).Append(")")
                End If
            End If
            If Accept("DEFAULT") Then
                ExpectKw("VALUES")
                sb.Append(" DEFAULT VALUES")
            ElseIf Accept("VALUES") Then
                sb.Append(" VALUES ")
                Dim firstRow As Boolean = True
                Do
                    ExpectOp("(")
                    If Not firstRow Then sb.Append(", ")
                    firstRow = False
                    sb.Append("(")
                    Dim i As Integer = 0
                    Do
                        Dim e As Ex = ParseExpr()
                        If i > 0 Then sb.Append(", ")
                        sb.Append(Coerce(e, If(i < targets.Count, targets(i), "")))
                        i += 1
                    Loop While AcceptOp(",")
                    ExpectOp(")")
                    sb.Append(")")
                Loop While AcceptOp(",")
            Else
                Dim r As SelectResult = TranslateSelect(targets)
                sb.Append(" ").Append(r.Sql)
            End If
            m_Scopes.Remove(scope)
            m_Stmt.CountsRows = True
            Dim ident As SourceColumn = tableCols.Find(Function(c) c.IsIdentity)
            If ident IsNot Nothing Then
                m_Stmt.IdentitySql = "SELECT " & QuoteIdent(ident.Name) & " FROM " & QuoteIdent(table) & " WHERE rowid = last_insert_rowid()"
            End If
            Return sb.ToString()
        End Function

        Private Function TranslateUpdate() As String
            ExpectKw("UPDATE")
            Dim tableParts As List(Of Tok) = ParseDottedName()
            Dim table As String = tableParts(tableParts.Count - 1).Value
            Dim tableCols As List(Of SourceColumn) = ColumnsOf(table)
            Dim scope As New List(Of ScopeEntry)
            scope.Add(New ScopeEntry() With {.Table = table, .Columns = tableCols})
            m_Scopes.Add(scope)
            Dim sb As New StringBuilder("UPDATE ")
            sb.Append(TableNameSql(tableParts))
            ExpectKw("SET")
            sb.Append(" SET ")
            Dim first As Boolean = True
            Do
                Dim parts As List(Of Tok) = ParseDottedName()
                Dim colTok As Tok = parts(parts.Count - 1)
                ExpectOp("=")
                Dim e As Ex = ParseExpr()
                Dim c As SourceColumn = FindColumn(tableCols, colTok.Value)
                If Not first Then sb.Append(", ")
                first = False
                sb.Append(IdentSql(colTok)).Append(" = ").Append(Coerce(e, If(c Is Nothing, "", c.CeType)))
            Loop While AcceptOp(",")
            If Peek().IsKw("FROM") Then sb.Append(" ").Append(ParseFrom(scope))
            If Accept("WHERE") Then sb.Append(" WHERE ").Append(ParseExpr().Sql)
            m_Scopes.Remove(scope)
            m_Stmt.CountsRows = True
            Return sb.ToString()
        End Function

        Private Function TranslateDelete() As String
            ExpectKw("DELETE")
            Accept("FROM")
            Dim tableParts As List(Of Tok) = ParseDottedName()
            Dim table As String = tableParts(tableParts.Count - 1).Value
            Dim scope As New List(Of ScopeEntry)
            scope.Add(New ScopeEntry() With {.Table = table, .Columns = ColumnsOf(table)})
            m_Scopes.Add(scope)
            Dim sb As New StringBuilder("DELETE FROM ")
            sb.Append(TableNameSql(tableParts))
            If Accept("WHERE") Then sb.Append(" WHERE ").Append(ParseExpr().Sql)
            m_Scopes.Remove(scope)
            m_Stmt.CountsRows = True
            Return sb.ToString()
        End Function

        Private Function TranslateCreateIndex() As String
            ExpectKw("CREATE")
            Dim unique As Boolean = Accept("UNIQUE")
            Accept("CLUSTERED", "NONCLUSTERED")
            ExpectKw("INDEX")
            Dim name As List(Of Tok) = ParseDottedName()
            ExpectKw("ON")
            Dim table As List(Of Tok) = ParseDottedName()
            ExpectOp("(")
            Dim cols As New List(Of String)
            Do
                Dim c As String = IdentSql(Take())
                If Accept("ASC") Then c &= " ASC"
                If Accept("DESC") Then c &= " DESC"
                cols.Add(c)
            Loop While AcceptOp(",")
            ExpectOp(")")
            SkipToEnd()
            Return "CREATE " & If(unique, "UNIQUE ", "") & "INDEX " & IdentSql(name(name.Count - 1)) & " ON " &
                   TableNameSql(table) & " (" & String.Join(", ", cols.ToArray()) & ")"
        End Function

        Private Function TranslateAlter() As String
            ExpectKw("ALTER")
            ExpectKw("TABLE")
            Dim tableParts As List(Of Tok) = ParseDottedName()
            Dim table As String = tableParts(tableParts.Count - 1).Value
            If Accept("ADD") Then
                If Peek().IsKw("CONSTRAINT", "PRIMARY", "FOREIGN", "UNIQUE", "CHECK") Then
                    SkipToEnd()     ' SQLite cannot add constraints to a table
                    Return Nothing
                End If
                Accept("COLUMN")
                Dim extra As New List(Of String)
                Dim def As String = ColumnDef(table, extra)
                Return "ALTER TABLE " & TableNameSql(tableParts) & " ADD COLUMN " & def
            End If
            If Accept("DROP") Then
                If Accept("CONSTRAINT") Then
                    SkipToEnd()
                    Return Nothing
                End If
                Accept("COLUMN")
                Return "ALTER TABLE " & TableNameSql(tableParts) & " DROP COLUMN " & IdentSql(Take())
            End If
            ' ALTER COLUMN: SQLite keeps any value in any column; nothing to do.
            SkipToEnd()
            Return Nothing
        End Function

        Private Function TranslateCreateTable(ByRef extra As List(Of String)) As String
            ExpectKw("CREATE")
            ExpectKw("TABLE")
            Dim tableParts As List(Of Tok) = ParseDottedName()
            Dim table As String = tableParts(tableParts.Count - 1).Value
            extra = New List(Of String)
            ExpectOp("(")
            Dim defs As New List(Of String)
            Do
                If Peek().IsKw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then
                    defs.Add(TableConstraint())
                Else
                    defs.Add(ColumnDef(table, extra))
                End If
            Loop While AcceptOp(",")
            ExpectOp(")")
            SkipToEnd()
            Return "CREATE TABLE " & TableNameSql(tableParts) & " (" & String.Join(", ", defs.ToArray()) & ")"
        End Function

        Private Function TableConstraint() As String
            Dim sb As New StringBuilder()
            If Accept("CONSTRAINT") Then sb.Append("CONSTRAINT ").Append(IdentSql(Take())).Append(" ")
            If Accept("PRIMARY") Then
                ExpectKw("KEY")
                Accept("CLUSTERED", "NONCLUSTERED")
                sb.Append("PRIMARY KEY ").Append(NameList())
                SkipIndexOptions()
            ElseIf Accept("UNIQUE") Then
                Accept("CLUSTERED", "NONCLUSTERED")
                sb.Append("UNIQUE ").Append(NameList())
                SkipIndexOptions()
            ElseIf Accept("FOREIGN") Then
                ExpectKw("KEY")
                sb.Append("FOREIGN KEY ").Append(NameList())
                sb.Append(" ").Append(ReferencesClause())
            ElseIf Accept("CHECK") Then
                ExpectOp("(")
                sb.Append("CHECK (").Append(ParseExpr().Sql).Append(")")
                ExpectOp(")")
            Else
                Throw ParseError()
            End If
            Return sb.ToString()
        End Function

        ''' <summary>WITH (PAD_INDEX = OFF, ...) ON [PRIMARY] after a key, as SQL Server scripts write it.</summary>
        Private Sub SkipIndexOptions()
            If Peek().IsKw("WITH") AndAlso Peek(1).IsOp("(") Then
                Take()
                SkipParens()
            End If
            If Peek().IsKw("ON") Then
                Take()
                Take()
            End If
        End Sub

        Private Sub SkipParens()
            ExpectOp("(")
            Dim depth As Integer = 1
            While depth > 0 AndAlso Peek().Kind <> TK.EOF
                Dim t As Tok = Take()
                If t.IsOp("(") Then depth += 1
                If t.IsOp(")") Then depth -= 1
            End While
        End Sub

        Private Function NameList() As String
            ExpectOp("(")
            Dim names As New List(Of String)
            Do
                names.Add(IdentSql(Take()))
                Accept("ASC", "DESC")
            Loop While AcceptOp(",")
            ExpectOp(")")
            Return "(" & String.Join(", ", names.ToArray()) & ")"
        End Function

        Private Function ReferencesClause() As String
            ExpectKw("REFERENCES")
            Dim parts As List(Of Tok) = ParseDottedName()
            Dim s As String = "REFERENCES " & TableNameSql(parts)
            If Peek().IsOp("(") Then s &= NameList()
            While Accept("ON")
                Dim what As String = Take().Value.ToUpperInvariant()
                If Accept("CASCADE") Then
                    s &= " ON " & what & " CASCADE"
                ElseIf Accept("NO") Then
                    ExpectKw("ACTION")
                    s &= " ON " & what & " NO ACTION"
                ElseIf Accept("SET") Then
                    s &= " ON " & what & " SET " & Take().Value.ToUpperInvariant()
                End If
            End While
            Return s
        End Function

        ''' <summary>A column definition; the declared type keeps the SQL CE type and its ROWGUIDCOL /
        ''' IDENTITY flags; an IDENTITY column is filled by a trigger (added to extra).</summary>
        Private Function ColumnDef(ByVal table As String, ByVal extra As List(Of String)) As String
            Dim nameTok As Tok = Take()
            If nameTok.Kind <> TK.Ident Then Throw ParseError()
            Dim typeWords As New List(Of String)
            While Peek().Kind = TK.Ident AndAlso (Not Reserved.Contains(Peek().Value) OrElse Peek().Quoted) AndAlso
                  (typeWords.Count = 0 OrElse Not Peek().Quoted)
                typeWords.Add(Take().Value)
            End While
            Dim size As String = ""
            If Peek().IsOp("(") Then
                Take()
                Dim parts As New List(Of String)
                While Not Peek().IsOp(")") AndAlso Peek().Kind <> TK.EOF
                    Dim t As Tok = Take()
                    If Not t.IsOp(",") Then parts.Add(t.Text)
                End While
                ExpectOp(")")
                size = " (" & String.Join(", ", parts.ToArray()) & ")"
            End If
            Dim declared As String = String.Join(" ", typeWords.ToArray())
            Dim ceType As String = SqlCeTypes.CeTypeOfDeclared(declared)
            Dim rowGuid As Boolean = False
            Dim identity As String = Nothing
            Dim cons As New List(Of String)
            Dim notNull As Boolean = False
            Do
                Dim t As Tok = Peek()
                If t.IsOp(",") OrElse t.IsOp(")") OrElse t.Kind = TK.EOF OrElse t.IsOp(";") Then Exit Do
                If Accept("ROWGUIDCOL") Then
                    rowGuid = True
                ElseIf Accept("IDENTITY") Then
                    identity = "1, 1"
                    If AcceptOp("(") Then
                        Dim seed As Ex = ParseExpr()
                        ExpectOp(",")
                        Dim inc As Ex = ParseExpr()
                        ExpectOp(")")
                        identity = seed.Sql & ", " & inc.Sql
                    End If
                ElseIf Accept("NOT") Then
                    ExpectKw("NULL")
                    notNull = True
                ElseIf Accept("NULL") Then
                ElseIf Accept("PRIMARY") Then
                    ExpectKw("KEY")
                    Accept("CLUSTERED", "NONCLUSTERED")
                    Dim dir As String = ""
                    If Accept("ASC") Then dir = " ASC"
                    If Accept("DESC") Then dir = " DESC"
                    cons.Add("PRIMARY KEY" & dir)
                    SkipIndexOptions()
                ElseIf Accept("UNIQUE") Then
                    Accept("CLUSTERED", "NONCLUSTERED")
                    cons.Add("UNIQUE")
                ElseIf Accept("DEFAULT") Then
                    cons.Add("DEFAULT " & DefaultSql(ParseUnary(), ceType))
                ElseIf t.IsKw("REFERENCES") Then
                    cons.Add(ReferencesClause())
                ElseIf Accept("FOREIGN") Then
                    ExpectKw("KEY")
                    cons.Add(ReferencesClause())
                ElseIf Accept("CONSTRAINT") Then
                    Take()
                ElseIf Accept("CHECK") Then
                    ExpectOp("(")
                    cons.Add("CHECK (" & ParseExpr().Sql & ")")
                    ExpectOp(")")
                ElseIf Accept("COLLATE") Then
                    Take()
                Else
                    Throw ParseError()
                End If
            Loop
            Dim decl As String = declared
            If rowGuid Then decl &= " ROWGUIDCOL"
            If identity IsNot Nothing Then
                decl &= " IDENTITY (" & identity & ")"
            Else
                decl &= size
            End If
            Dim sb As New StringBuilder()
            sb.Append(IdentSql(nameTok)).Append(" ").Append(decl)
            If ceType = "nvarchar" OrElse ceType = "nchar" OrElse ceType = "ntext" OrElse ceType = "uniqueidentifier" Then
                sb.Append(" COLLATE NOCASE")
            End If
            ' An IDENTITY column is NULL until its trigger fills it, so it cannot be NOT NULL here.
            If notNull AndAlso identity Is Nothing Then sb.Append(" NOT NULL")
            For Each c As String In cons
                sb.Append(" ").Append(c)
            Next
            If identity IsNot Nothing Then
                Dim parts As String() = identity.Split(","c)
                Dim seed As String = parts(0).Trim()
                Dim inc As String = If(parts.Length > 1, parts(1).Trim(), "1")
                Dim col As String = QuoteIdent(nameTok.Value)
                Dim tab As String = QuoteIdent(table)
                extra.Add("CREATE TRIGGER " & QuoteIdent("ce_identity_" & table & "_" & nameTok.Value) &
                          " AFTER INSERT ON " & tab & " FOR EACH ROW WHEN NEW." & col & " IS NULL BEGIN UPDATE " & tab &
                          " SET " & col & " = (SELECT COALESCE(MAX(" & col & "), (" & seed & ") - (" & inc & ")) + (" & inc &
                          ") FROM " & tab & ") WHERE rowid = NEW.rowid; END")
            End If
            Return sb.ToString()
        End Function

        Private Function DefaultSql(ByVal e As Ex, ByVal ceType As String) As String
            If e.StrLit IsNot Nothing OrElse e.NumLit IsNot Nothing Then
                Dim s As String = Coerce(e, ceType)
                If s.StartsWith("-") Then s = "(" & s & ")"
                Return s
            End If
            If e.Sql = "NULL" Then Return "NULL"
            Return "(" & e.Sql & ")"
        End Function

#End Region

#Region "SELECT"

        ''' <summary>A SELECT (with UNION, ORDER BY, TOP); targets: the column types an INSERT gives it.</summary>
        Private Function TranslateSelect(Optional ByVal targets As List(Of String) = Nothing) As SelectResult
            If Peek().IsOp("(") Then
                Take()
                Dim inner As SelectResult = TranslateSelect(targets)
                ExpectOp(")")
                Return inner
            End If
            Dim limit As String = Nothing
            Dim result As SelectResult = SelectCore(targets, limit)
            Dim sb As New StringBuilder(result.Sql)
            While Peek().IsKw("UNION", "EXCEPT", "INTERSECT")
                sb.Append(" ").Append(Take().Value.ToUpperInvariant())
                If Accept("ALL") Then sb.Append(" ALL")
                Dim dummy As String = Nothing
                Dim paren As Boolean = AcceptOp("(")
                Dim more As SelectResult = SelectCore(targets, dummy)
                If paren Then ExpectOp(")")
                sb.Append(" ").Append(more.Sql)
            End While
            If Accept("ORDER") Then
                ExpectKw("BY")
                sb.Append(" ORDER BY ")
                Dim first As Boolean = True
                ' ORDER BY sees the last core's tables and its column aliases.
                Do
                    Dim e As Ex = ParseExpr()
                    If Not first Then sb.Append(", ")
                    first = False
                    sb.Append(e.Sql)
                    If Accept("ASC") Then sb.Append(" ASC")
                    If Accept("DESC") Then sb.Append(" DESC")
                Loop While AcceptOp(",")
            End If
            If m_PendingScope IsNot Nothing Then
                m_Scopes.Remove(m_PendingScope)
                m_PendingScope = Nothing
            End If
            If limit IsNot Nothing Then sb.Append(" LIMIT ").Append(limit)
            result.Sql = sb.ToString()
            Return result
        End Function

        Private m_PendingScope As List(Of ScopeEntry)

        Private Function SelectCore(ByVal targets As List(Of String), ByRef limit As String) As SelectResult
            If m_PendingScope IsNot Nothing Then
                m_Scopes.Remove(m_PendingScope)
                m_PendingScope = Nothing
            End If
            ExpectKw("SELECT")
            Dim res As New SelectResult()
            Dim sb As New StringBuilder("SELECT ")
            If Accept("DISTINCT") Then sb.Append("DISTINCT ")
            Accept("ALL")
            If Accept("TOP") Then
                Dim paren As Boolean = AcceptOp("(")
                limit = Take().Text
                If paren Then ExpectOp(")")
                Accept("PERCENT")
            End If
            ' The FROM clause is read first, so that the select list knows the tables.
            Dim listStart As Integer = m_Pos
            Dim depth As Integer = 0
            Dim k As Integer = m_Pos
            Dim fromAt As Integer = -1
            While k < m_Toks.Count - 1
                Dim t As Tok = m_Toks(k)
                If t.IsOp("(") Then
                    depth += 1
                ElseIf t.IsOp(")") Then
                    If depth = 0 Then Exit While
                    depth -= 1
                ElseIf depth = 0 Then
                    If t.IsKw("FROM") Then
                        fromAt = k
                        Exit While
                    End If
                    If t.IsOp(";") OrElse t.IsKw("WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "INTO") Then Exit While
                End If
                k += 1
            End While
            Dim scope As New List(Of ScopeEntry)
            m_Scopes.Add(scope)
            Dim fromSql As String = ""
            Dim listEnd As Integer = k
            Dim afterFrom As Integer = k
            If fromAt >= 0 Then
                m_Pos = fromAt
                fromSql = ParseFrom(scope)
                afterFrom = m_Pos
            End If
            If scope.Count > 0 Then res.MainTable = scope(0).Table
            m_Pos = listStart
            Dim items As New List(Of String)
            Do
                items.Add(SelectItem(scope, res, targets))
            Loop While AcceptOp(",")
            If m_Pos <> listEnd Then Throw ParseError()
            m_Pos = afterFrom
            sb.Append(String.Join(", ", items.ToArray()))
            If fromSql <> "" Then sb.Append(" ").Append(fromSql)
            If Accept("WHERE") Then sb.Append(" WHERE ").Append(ParseExpr().Sql)
            If Accept("GROUP") Then
                ExpectKw("BY")
                sb.Append(" GROUP BY ")
                Dim first As Boolean = True
                Do
                    If Not first Then sb.Append(", ")
                    first = False
                    sb.Append(ParseExpr().Sql)
                Loop While AcceptOp(",")
            End If
            If Accept("HAVING") Then sb.Append(" HAVING ").Append(ParseExpr().Sql)
            res.Sql = sb.ToString()
            m_PendingScope = scope    ' kept for ORDER BY; removed by the caller
            Return res
        End Function

        Private Function SelectItem(ByVal scope As List(Of ScopeEntry), ByVal res As SelectResult, ByVal targets As List(Of String)) As String
            ' *  or  t.*
            If Peek().IsOp("*") Then
                Take()
                For Each e As ScopeEntry In scope
                    AddAll(res, e)
                Next
                Return "*"
            End If
            If Peek().Kind = TK.Ident AndAlso Peek(1).IsOp(".") AndAlso Peek(2).IsOp("*") Then
                Dim q As Tok = Take()
                Take() : Take()
                For Each e As ScopeEntry In scope
                    If String.Equals(e.AliasName, q.Value, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(e.Table, q.Value, StringComparison.OrdinalIgnoreCase) Then AddAll(res, e)
                Next
                Return IdentSql(q) & ".*"
            End If
            Dim aliasName As String = Nothing
            ' aliasName = expression
            If (Peek().Kind = TK.Ident OrElse Peek().Kind = TK.Str) AndAlso Peek(1).IsOp("=") AndAlso
               Not Reserved.Contains(Peek().Value) Then
                aliasName = Take().Value
                Take()
            End If
            Dim ex As Ex = ParseExpr()
            If aliasName Is Nothing Then
                If Accept("AS") Then
                    aliasName = Take().Value
                ElseIf (Peek().Kind = TK.Ident AndAlso (Peek().Quoted OrElse Not Reserved.Contains(Peek().Value))) OrElse Peek().Kind = TK.Str Then
                    aliasName = Take().Value
                End If
            End If
            Dim i As Integer = res.Types.Count
            Dim sql As String = ex.Sql
            If targets IsNot Nothing AndAlso i < targets.Count Then sql = Coerce(ex, targets(i))
            res.Types.Add(ex.Type)
            res.Sources.Add(ex.Column)
            Dim name As String
            If aliasName IsNot Nothing Then
                name = aliasName
            ElseIf ex.Column IsNot Nothing OrElse ex.ColumnName <> "" Then
                name = ex.ColumnName
            Else
                name = ""
            End If
            res.Names.Add(name)
            If aliasName IsNot Nothing OrElse ex.ColumnName = "" Then sql &= " AS " & QuoteIdent(name)
            Return sql
        End Function

        Private Shared Sub AddAll(ByVal res As SelectResult, ByVal e As ScopeEntry)
            For Each c As SourceColumn In e.Columns
                res.Types.Add(c.CeType)
                res.Names.Add(c.Name)
                res.Sources.Add(c)
            Next
        End Sub

        ''' <summary>FROM t [AS] a [INNER|LEFT|RIGHT|FULL|CROSS] JOIN u ON ... , registering each table.</summary>
        Private Function ParseFrom(ByVal scope As List(Of ScopeEntry)) As String
            ExpectKw("FROM")
            Dim sb As New StringBuilder("FROM ")
            sb.Append(TableSource(scope))
            Do
                If AcceptOp(",") Then
                    sb.Append(", ").Append(TableSource(scope))
                    Continue Do
                End If
                Dim join As String = Nothing
                If Accept("INNER") Then
                    join = "INNER JOIN"
                ElseIf Accept("LEFT") Then
                    Accept("OUTER")
                    join = "LEFT OUTER JOIN"
                ElseIf Accept("RIGHT") Then
                    Accept("OUTER")
                    join = "RIGHT OUTER JOIN"
                ElseIf Accept("FULL") Then
                    Accept("OUTER")
                    join = "FULL OUTER JOIN"
                ElseIf Accept("CROSS") Then
                    join = "CROSS JOIN"
                ElseIf Peek().IsKw("JOIN") Then
                    join = "INNER JOIN"
                End If
                If join Is Nothing Then Exit Do
                ExpectKw("JOIN")
                sb.Append(" ").Append(join).Append(" ").Append(TableSource(scope))
                If Accept("ON") Then sb.Append(" ON ").Append(ParseExpr().Sql)
            Loop
            Return sb.ToString()
        End Function

        Private Function TableSource(ByVal scope As List(Of ScopeEntry)) As String
            Dim entry As New ScopeEntry()
            Dim sql As String
            If Peek().IsOp("(") AndAlso Peek(1).IsKw("SELECT") Then
                Take()
                Dim savedPending As List(Of ScopeEntry) = m_PendingScope
                m_PendingScope = Nothing
                Dim inner As SelectResult = TranslateSelect()
                m_PendingScope = savedPending
                ExpectOp(")")
                sql = "(" & inner.Sql & ")"
                entry.Columns = New List(Of SourceColumn)
                For i As Integer = 0 To inner.Names.Count - 1
                    Dim c As New SourceColumn()
                    c.Name = inner.Names(i)
                    c.CeType = inner.Types(i)
                    entry.Columns.Add(c)
                Next
            Else
                Dim parts As List(Of Tok) = ParseDottedName()
                entry.Table = parts(parts.Count - 1).Value
                entry.Columns = ColumnsOf(entry.Table)
                sql = TableNameSql(parts)
            End If
            If Accept("AS") Then
                entry.AliasName = Take().Value
                sql &= " AS " & QuoteIdent(entry.AliasName)
            ElseIf Peek().Kind = TK.Ident AndAlso (Peek().Quoted OrElse Not Reserved.Contains(Peek().Value)) Then
                entry.AliasName = Take().Value
                sql &= " AS " & QuoteIdent(entry.AliasName)
            End If
            If Peek().IsKw("WITH") AndAlso Peek(1).IsOp("(") Then
                Take() : Take()
                While Not Peek().IsOp(")") AndAlso Peek().Kind <> TK.EOF
                    Take()
                End While
                ExpectOp(")")
            End If
            scope.Add(entry)
            Return sql
        End Function

#End Region

#Region "Expressions"

        ''' <summary>The SQL of e where it meets a column of type target: literals and parameters are
        ''' given the form that column keeps.</summary>
        Private Shared Function Coerce(ByVal e As Ex, ByVal target As String) As String
            If String.IsNullOrEmpty(target) Then Return e.Sql
            If e.Param IsNot Nothing Then
                If e.Param.TargetType = "" Then e.Param.TargetType = target
                Return e.Sql
            End If
            If e.StrLit IsNot Nothing Then
                Select Case target
                    Case "datetime"
                        If e.StrLit.Trim() = "" Then Return QuoteStr("1900-01-01 00:00:00")
                        Dim d As Date
                        If SqlCeTypes.TryParseDate(e.StrLit, d) Then Return QuoteStr(SqlCeTypes.DateText(d))
                        Throw New SqlCeException("There was a syntax error in the date format. [ expression = " & e.StrLit & " ]", 25933, Nothing)
                    Case "uniqueidentifier"
                        Dim g As Guid
                        If Guid.TryParse(e.StrLit.Trim(), g) Then Return QuoteStr(SqlCeTypes.GuidText(g))
                        Return e.Sql
                    Case "bit"
                        Dim b As Boolean
                        If Boolean.TryParse(e.StrLit.Trim(), b) Then Return If(b, "1", "0")
                        Dim n As Double
                        If Double.TryParse(e.StrLit.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return If(n <> 0, "1", "0")
                        Return e.Sql
                    Case "int", "smallint", "tinyint", "bigint", "real", "float", "numeric", "money"
                        Dim n As Double
                        If Double.TryParse(e.StrLit.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return e.StrLit.Trim()
                        Return e.Sql
                    Case "nvarchar", "nchar", "ntext"
                        Return QuoteStr(e.StrLit)     ' text keeps its case, even when it looks like a GUID
                    Case Else
                        Return e.Sql
                End Select
            End If
            If e.NumLit IsNot Nothing Then
                Select Case target
                    Case "bit"
                        Dim n As Double
                        If Double.TryParse(e.NumLit, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return If(n <> 0, "1", "0")
                    Case "nvarchar", "nchar", "ntext"
                        Return QuoteStr(e.NumLit)
                End Select
            End If
            Return e.Sql
        End Function

        Private Function ParseExpr() As Ex
            Return ParseOr()
        End Function

        Private Function ParseOr() As Ex
            Dim left As Ex = ParseAnd()
            While Accept("OR")
                Dim right As Ex = ParseAnd()
                left = New Ex(left.Sql & " OR " & right.Sql, "bit")
            End While
            Return left
        End Function

        Private Function ParseAnd() As Ex
            Dim left As Ex = ParseNot()
            While Accept("AND")
                Dim right As Ex = ParseNot()
                left = New Ex(left.Sql & " AND " & right.Sql, "bit")
            End While
            Return left
        End Function

        Private Function ParseNot() As Ex
            If Accept("NOT") Then
                Dim e As Ex = ParseNot()
                Return New Ex("NOT " & e.Sql, "bit")
            End If
            Return ParsePredicate()
        End Function

        Private Shared Function CompareType(ByVal e As Ex) As String
            ' The type a literal on the other side is stored as: a column's or an expression's type.
            If e.StrLit IsNot Nothing OrElse e.NumLit IsNot Nothing OrElse e.Param IsNot Nothing Then Return ""
            Return e.Type
        End Function

        Private Function ParsePredicate() As Ex
            Dim left As Ex = ParseAdditive()
            Do
                Dim t As Tok = Peek()
                If t.IsOp("=", "<>", "!=", "<", ">", "<=", ">=", "!<", "!>") Then
                    Take()
                    Dim right As Ex = ParseAdditive()
                    Dim op As String = t.Value
                    If op = "!=" Then op = "<>"
                    If op = "!<" Then op = ">="
                    If op = "!>" Then op = "<="
                    Dim ls As String = Coerce(left, CompareType(right))
                    Dim rs As String = Coerce(right, CompareType(left))
                    left = New Ex(ls & " " & op & " " & rs, "bit")
                    Continue Do
                End If
                If t.IsKw("IS") Then
                    Take()
                    Dim neg As Boolean = Accept("NOT")
                    ExpectKw("NULL")
                    left = New Ex(left.Sql & If(neg, " IS NOT NULL", " IS NULL"), "bit")
                    Continue Do
                End If
                Dim negate As Boolean = False
                If t.IsKw("NOT") AndAlso Peek(1).IsKw("LIKE", "IN", "BETWEEN") Then
                    Take()
                    negate = True
                    t = Peek()
                End If
                Dim notSql As String = If(negate, " NOT", "")
                If t.IsKw("LIKE") Then
                    Take()
                    Dim right As Ex = ParseAdditive()
                    Dim s As String = left.Sql & notSql & " LIKE " & right.Sql
                    If Accept("ESCAPE") Then s &= " ESCAPE " & ParseAdditive().Sql
                    left = New Ex(s, "bit")
                    Continue Do
                End If
                If t.IsKw("IN") Then
                    Take()
                    ExpectOp("(")
                    Dim target As String = CompareType(left)
                    Dim s As String
                    If Peek().IsKw("SELECT") Then
                        s = "(" & SubSelect().Sql & ")"
                    Else
                        Dim items As New List(Of String)
                        Do
                            items.Add(Coerce(ParseExpr(), target))
                        Loop While AcceptOp(",")
                        s = "(" & String.Join(", ", items.ToArray()) & ")"
                    End If
                    ExpectOp(")")
                    left = New Ex(left.Sql & notSql & " IN " & s, "bit")
                    Continue Do
                End If
                If t.IsKw("BETWEEN") Then
                    Take()
                    Dim target As String = CompareType(left)
                    Dim a As Ex = ParseAdditive()
                    ExpectKw("AND")
                    Dim b As Ex = ParseAdditive()
                    left = New Ex(left.Sql & notSql & " BETWEEN " & Coerce(a, target) & " AND " & Coerce(b, target), "bit")
                    Continue Do
                End If
                If negate Then Throw ParseError()
                Exit Do
            Loop
            Return left
        End Function

        Private Shared Function IsText(ByVal e As Ex) As Boolean
            Return e.StrLit IsNot Nothing OrElse e.Type = "nvarchar" OrElse e.Type = "nchar" OrElse e.Type = "ntext"
        End Function

        Private Shared ReadOnly Precedence As String() = {
            "datetime", "float", "real", "numeric", "money", "bigint", "int", "smallint", "tinyint", "bit"}

        ''' <summary>Type of a numeric operation's result: the higher of the two, as SQL Server ranks them.</summary>
        Private Shared Function NumericResult(ByVal a As String, ByVal b As String) As String
            Dim ia As Integer = Array.IndexOf(Precedence, a)
            Dim ib As Integer = Array.IndexOf(Precedence, b)
            If ia < 0 AndAlso ib < 0 Then Return ""
            If ia < 0 Then Return If(b = "bit", "int", b)
            If ib < 0 Then Return If(a = "bit", "int", a)
            Dim r As String = Precedence(Math.Min(ia, ib))
            Return If(r = "bit", "int", r)
        End Function

        Private Function ParseAdditive() As Ex
            Dim left As Ex = ParseMultiplicative()
            While Peek().IsOp("+", "-", "||", "&", "|", "^")
                Dim op As String = Take().Value
                Dim right As Ex = ParseMultiplicative()
                If (op = "+" AndAlso (IsText(left) OrElse IsText(right))) OrElse op = "||" Then
                    left = New Ex(left.Sql & " || " & right.Sql, "nvarchar")
                ElseIf left.Type = "datetime" AndAlso (op = "+" OrElse op = "-") AndAlso right.Type <> "datetime" Then
                    left = New Ex("strftime('%Y-%m-%d %H:%M:%S', julianday(" & left.Sql & ") " & op & " (" & right.Sql & "))", "datetime")
                Else
                    left = New Ex(left.Sql & " " & op & " " & right.Sql, NumericResult(left.Type, right.Type))
                End If
            End While
            Return left
        End Function

        Private Function ParseMultiplicative() As Ex
            Dim left As Ex = ParseUnary()
            While Peek().IsOp("*", "/", "%")
                Dim op As String = Take().Value
                Dim right As Ex = ParseUnary()
                left = New Ex(left.Sql & " " & op & " " & right.Sql, NumericResult(left.Type, right.Type))
            End While
            Return left
        End Function

        Private Function ParseUnary() As Ex
            If AcceptOp("-") Then
                Dim e As Ex = ParseUnary()
                Dim r As New Ex("-" & e.Sql, e.Type)
                If e.NumLit IsNot Nothing Then r.NumLit = If(e.NumLit.StartsWith("-"), e.NumLit.Substring(1), "-" & e.NumLit)
                Return r
            End If
            If AcceptOp("+") Then Return ParseUnary()
            If AcceptOp("~") Then
                Dim e As Ex = ParseUnary()
                If e.Type = "bit" Then Return New Ex("(1 - " & e.Sql & ")", "bit")
                Return New Ex("~" & e.Sql, e.Type)
            End If
            Return ParsePrimary()
        End Function

        Private Function SubSelect() As SelectResult
            Dim savedPending As List(Of ScopeEntry) = m_PendingScope
            m_PendingScope = Nothing
            Dim r As SelectResult = TranslateSelect()
            m_PendingScope = savedPending
            Return r
        End Function

        Private Function NewParam(ByVal t As Tok) As Ex
            Dim ref As SqlCeParamRef = Nothing
            If t.Value = "?" Then
                ref = New SqlCeParamRef()
                ref.Position = m_Positional
                ref.SqliteName = "@__p" & m_Positional.ToString(CultureInfo.InvariantCulture)
                m_Positional += 1
                m_Stmt.Params.Add(ref)
            Else
                Dim name As String = t.Value.TrimStart("@"c, ":"c)
                If t.Value.StartsWith("@@") Then
                    Select Case name.ToUpperInvariant()
                        Case "IDENTITY"
                            name = "@@IDENTITY"
                        Case "ROWCOUNT"
                            Return New Ex("changes()", "int")
                        Case "VERSION"
                            Return New Ex(QuoteStr("Microsoft SQL Server Compact 3.5 (stand-in over SQLite)"), "nvarchar")
                        Case Else
                            Return New Ex("NULL")
                    End Select
                End If
                For Each p As SqlCeParamRef In m_Stmt.Params
                    If p.Position < 0 AndAlso String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then ref = p
                Next
                If ref Is Nothing Then
                    ref = New SqlCeParamRef()
                    ref.Name = name
                    ref.SqliteName = If(name = "@@IDENTITY", "@__identity", "@" & Text.RegularExpressions.Regex.Replace(name, "[^A-Za-z0-9_]", "_"))
                    m_Stmt.Params.Add(ref)
                End If
            End If
            Dim e As New Ex(ref.SqliteName, If(ref.Name = "@@IDENTITY", "int", ""))
            e.Param = ref
            Return e
        End Function

        Private Function ParsePrimary() As Ex
            Dim t As Tok = Peek()
            Select Case t.Kind
                Case TK.Num
                    Take()
                    Dim e As New Ex(t.Value)
                    e.NumLit = t.Value
                    If t.Value.Contains("e") OrElse t.Value.Contains("E") Then
                        e.Type = "float"
                    ElseIf t.Value.Contains(".") Then
                        e.Type = "numeric"
                    Else
                        Dim l As Long
                        e.Type = If(Long.TryParse(t.Value, l) AndAlso l <= Integer.MaxValue, "int", "bigint")
                    End If
                    Return e
                Case TK.Str
                    Take()
                    Dim v As String = t.Value
                    If SqlCeTypes.LooksLikeGuid(v.Trim()) Then v = SqlCeTypes.GuidText(New Guid(v.Trim()))
                    Dim e As New Ex(QuoteStr(v), "nvarchar")
                    e.StrLit = t.Value
                    Return e
                Case TK.Blob
                    Take()
                    Return New Ex("X'" & t.Value & "'", "varbinary")
                Case TK.Param
                    Take()
                    Return NewParam(t)
                Case TK.Op
                    If t.IsOp("(") Then
                        Take()
                        If Peek().IsKw("SELECT") Then
                            Dim r As SelectResult = SubSelect()
                            ExpectOp(")")
                            Return New Ex("(" & r.Sql & ")", If(r.Types.Count > 0, r.Types(0), ""))
                        End If
                        Dim inner As Ex = ParseExpr()
                        If AcceptOp(",") Then
                            ' a row value (a, b, ...)
                            Dim items As New List(Of String) From {inner.Sql}
                            Do
                                items.Add(ParseExpr().Sql)
                            Loop While AcceptOp(",")
                            ExpectOp(")")
                            Return New Ex("(" & String.Join(", ", items.ToArray()) & ")")
                        End If
                        ExpectOp(")")
                        If inner.Column IsNot Nothing OrElse inner.ColumnName <> "" OrElse inner.StrLit IsNot Nothing OrElse
                           inner.NumLit IsNot Nothing OrElse inner.Param IsNot Nothing Then Return inner
                        Dim e As New Ex("(" & inner.Sql & ")", inner.Type)
                        Return e
                    End If
                    If t.IsOp("*") Then
                        Take()
                        Return New Ex("*")
                    End If
                    Throw ParseError()
                Case TK.Ident
                    If Not t.Quoted Then
                        If t.IsKw("NULL") Then
                            Take()
                            Return New Ex("NULL")
                        End If
                        If t.IsKw("CASE") Then Return ParseCase()
                        If t.IsKw("EXISTS") Then
                            Take()
                            ExpectOp("(")
                            Dim r As SelectResult = SubSelect()
                            ExpectOp(")")
                            Return New Ex("EXISTS (" & r.Sql & ")", "bit")
                        End If
                        If t.IsKw("CURRENT_TIMESTAMP") Then
                            Take()
                            Return New Ex(GetDateSql, "datetime")
                        End If
                        If t.IsKw("TRUE") Then
                            Take()
                            Return New Ex("1", "bit") With {.NumLit = "1"}
                        End If
                        If t.IsKw("FALSE") Then
                            Take()
                            Return New Ex("0", "bit") With {.NumLit = "0"}
                        End If
                        If Peek(1).IsOp("(") AndAlso (Not Reserved.Contains(t.Value) OrElse t.IsKw("LEFT", "RIGHT")) Then Return ParseFunction()
                    End If
                    Return ParseColumnRef()
                Case Else
                    Throw ParseError()
            End Select
        End Function

        Private Function ParseColumnRef() As Ex
            Dim parts As List(Of Tok) = ParseDottedName()
            Dim nameTok As Tok = parts(parts.Count - 1)
            Dim qualifier As String = If(parts.Count >= 2, parts(parts.Count - 2).Value, "")
            Dim sql As String
            If parts.Count >= 2 Then
                sql = IdentSql(parts(parts.Count - 2)) & "." & IdentSql(nameTok)
            Else
                sql = IdentSql(nameTok)
            End If
            Dim c As SourceColumn = ResolveColumn(qualifier, nameTok.Value)
            Dim e As New Ex(sql, If(c Is Nothing, "", c.CeType))
            e.Column = c
            e.ColumnName = nameTok.Value
            Return e
        End Function

        Private Function ParseCase() As Ex
            ExpectKw("CASE")
            Dim sb As New StringBuilder("CASE")
            Dim subject As Ex = Nothing
            If Not Peek().IsKw("WHEN") Then
                subject = ParseExpr()
                sb.Append(" ").Append(subject.Sql)
            End If
            Dim type As String = ""
            While Accept("WHEN")
                Dim w As Ex = ParseExpr()
                If subject IsNot Nothing Then
                    sb.Append(" WHEN ").Append(Coerce(w, CompareType(subject)))
                Else
                    sb.Append(" WHEN ").Append(w.Sql)
                End If
                ExpectKw("THEN")
                Dim r As Ex = ParseExpr()
                sb.Append(" THEN ").Append(r.Sql)
                If type = "" Then type = r.Type
            End While
            If Accept("ELSE") Then
                Dim r As Ex = ParseExpr()
                sb.Append(" ELSE ").Append(r.Sql)
                If type = "" Then type = r.Type
            End If
            ExpectKw("END")
            sb.Append(" END")
            Return New Ex(sb.ToString(), type)
        End Function

        ''' <summary>A type name as CONVERT and CAST take it: nvarchar(12), national character varying (5), int...</summary>
        Private Function ParseTypeName() As String
            Dim words As New List(Of String)
            While Peek().Kind = TK.Ident AndAlso Not Peek().IsKw("AS")
                words.Add(Take().Value)
            End While
            If Peek().IsOp("(") Then
                Take()
                While Not Peek().IsOp(")") AndAlso Peek().Kind <> TK.EOF
                    Take()
                End While
                ExpectOp(")")
            End If
            Dim ce As String = SqlCeTypes.CeTypeOfDeclared(String.Join(" ", words.ToArray()))
            Return If(ce = "", "nvarchar", ce)
        End Function

        ''' <summary>Converts e to the SQL CE type target (CONVERT and CAST); style as CONVERT's third argument.</summary>
        Private Shared Function ConvertSql(ByVal e As Ex, ByVal target As String, ByVal style As Integer) As Ex
            Select Case target
                Case "nvarchar", "nchar", "ntext"
                    If e.Type = "datetime" Then Return New Ex(DateStyleSql(e.Sql, style), "nvarchar")
                    If e.StrLit IsNot Nothing Then Return New Ex(e.Sql, "nvarchar") With {.StrLit = e.StrLit}
                    If e.Type = "nvarchar" OrElse e.Type = "nchar" OrElse e.Type = "ntext" OrElse e.Type = "uniqueidentifier" Then Return New Ex(e.Sql, "nvarchar")
                    If e.Type = "real" OrElse e.Type = "float" Then
                        Return New Ex("CASE WHEN " & e.Sql & " = CAST(" & e.Sql & " AS INTEGER) THEN CAST(CAST(" & e.Sql & " AS INTEGER) AS TEXT) ELSE CAST(" & e.Sql & " AS TEXT) END", "nvarchar")
                    End If
                    Return New Ex("CAST(" & e.Sql & " AS TEXT)", "nvarchar")
                Case "datetime"
                    If e.StrLit IsNot Nothing Then
                        Dim d As Date
                        If ParseStyledDate(e.StrLit, style, d) Then Return New Ex(QuoteStr(SqlCeTypes.DateText(d)), "datetime")
                        Throw New SqlCeException("There was a syntax error in the date format. [ expression = " & e.StrLit & " ]", 25933, Nothing)
                    End If
                    If e.Type = "int" OrElse e.Type = "float" OrElse e.Type = "real" OrElse e.Type = "numeric" Then
                        Return New Ex("strftime('%Y-%m-%d %H:%M:%S', julianday('1900-01-01') + " & e.Sql & ")", "datetime")
                    End If
                    Return New Ex(e.Sql, "datetime")
                Case "int", "smallint", "tinyint", "bigint"
                    Return New Ex("CAST(" & e.Sql & " AS INTEGER)", target)
                Case "real", "float", "numeric", "money"
                    Return New Ex("CAST(" & e.Sql & " AS REAL)", target)
                Case "bit"
                    Return New Ex("(CASE WHEN " & e.Sql & " IS NULL THEN NULL WHEN " & e.Sql & " IN (0, '0', 'false', 'False') THEN 0 ELSE 1 END)", "bit")
                Case "uniqueidentifier"
                    If e.StrLit IsNot Nothing Then
                        Dim g As Guid
                        If Guid.TryParse(e.StrLit.Trim(), g) Then Return New Ex(QuoteStr(SqlCeTypes.GuidText(g)), "uniqueidentifier")
                    End If
                    Return New Ex("upper(" & e.Sql & ")", "uniqueidentifier")
                Case "image", "varbinary", "binary"
                    Return New Ex("CAST(" & e.Sql & " AS BLOB)", target)
            End Select
            Return New Ex(e.Sql, target)
        End Function

        Private Shared Function ParseStyledDate(ByVal s As String, ByVal style As Integer, ByRef d As Date) As Boolean
            Dim fmt As String = Nothing
            Select Case style
                Case 3 : fmt = "d/M/yy"
                Case 103 : fmt = "d/M/yyyy"
                Case 4 : fmt = "d.M.yy"
                Case 104 : fmt = "d.M.yyyy"
                Case 5 : fmt = "d-M-yy"
                Case 105 : fmt = "d-M-yyyy"
                Case 1 : fmt = "M/d/yy"
                Case 101 : fmt = "M/d/yyyy"
                Case 2 : fmt = "yy.M.d"
                Case 102 : fmt = "yyyy.M.d"
                Case 111 : fmt = "yyyy/M/d"
                Case 112 : fmt = "yyyyMMdd"
            End Select
            If fmt IsNot Nothing AndAlso Date.TryParseExact(s.Trim(), fmt, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return True
            Return SqlCeTypes.TryParseDate(s, d)
        End Function

        ''' <summary>A datetime shown as text in one of SQL Server's CONVERT styles (3 = dd/mm/yy, 108 = hh:mi:ss...).</summary>
        Private Shared Function DateStyleSql(ByVal x As String, ByVal style As Integer) As String
            Dim pattern As String
            Select Case style
                Case 1 : pattern = "mm/dd/yy"
                Case 101 : pattern = "mm/dd/yyyy"
                Case 2 : pattern = "yy.mm.dd"
                Case 102 : pattern = "yyyy.mm.dd"
                Case 3 : pattern = "dd/mm/yy"
                Case 103 : pattern = "dd/mm/yyyy"
                Case 4 : pattern = "dd.mm.yy"
                Case 104 : pattern = "dd.mm.yyyy"
                Case 5 : pattern = "dd-mm-yy"
                Case 105 : pattern = "dd-mm-yyyy"
                Case 8, 108 : pattern = "hh:mi:ss"
                Case 10 : pattern = "mm-dd-yy"
                Case 110 : pattern = "mm-dd-yyyy"
                Case 11 : pattern = "yy/mm/dd"
                Case 111 : pattern = "yyyy/mm/dd"
                Case 12 : pattern = "yymmdd"
                Case 112 : pattern = "yyyymmdd"
                Case 20, 120 : pattern = "yyyy-mm-dd hh:mi:ss"
                Case 21, 121 : pattern = "yyyy-mm-dd hh:mi:ss.000"
                Case 126 : pattern = "yyyy-mm-ddThh:mi:ss"
                Case Else
                    ' 0 / 100: mon dd yyyy hh:miAM
                    Return "(substr('JanFebMarAprMayJunJulAugSepOctNovDec', 3 * strftime('%m', " & x & ") - 2, 3) || ' ' || " &
                           "printf('%2d', strftime('%d', " & x & ")) || ' ' || strftime('%Y', " & x & ") || ' ' || " &
                           "printf('%2d', (strftime('%H', " & x & ") + 11) % 12 + 1) || ':' || strftime('%M', " & x & ") || " &
                           "CASE WHEN strftime('%H', " & x & ") < '12' THEN 'AM' ELSE 'PM' END)"
            End Select
            ' yy is the only piece strftime has no code for.
            Dim pieces As New List(Of String)
            Dim fmt As New StringBuilder()
            Dim i As Integer = 0
            While i < pattern.Length
                If pattern.Substring(i).StartsWith("yyyy") Then
                    fmt.Append("%Y") : i += 4
                ElseIf pattern.Substring(i).StartsWith("yy") Then
                    If fmt.Length > 0 Then pieces.Add("strftime('" & fmt.ToString() & "', " & x & ")")
                    fmt.Clear()
                    pieces.Add("substr(strftime('%Y', " & x & "), 3, 2)")
                    i += 2
                ElseIf pattern.Substring(i).StartsWith("mm") Then
                    fmt.Append("%m") : i += 2
                ElseIf pattern.Substring(i).StartsWith("dd") Then
                    fmt.Append("%d") : i += 2
                ElseIf pattern.Substring(i).StartsWith("hh") Then
                    fmt.Append("%H") : i += 2
                ElseIf pattern.Substring(i).StartsWith("mi") Then
                    fmt.Append("%M") : i += 2
                ElseIf pattern.Substring(i).StartsWith("ss") Then
                    fmt.Append("%S") : i += 2
                Else
                    fmt.Append(pattern(i)) : i += 1
                End If
            End While
            If fmt.Length > 0 Then pieces.Add("strftime('" & fmt.ToString() & "', " & x & ")")
            Return "(" & String.Join(" || ", pieces.ToArray()) & ")"
        End Function

        Private Shared Function DatePartCode(ByVal part As String) As String
            Select Case part.ToLowerInvariant()
                Case "year", "yy", "yyyy" : Return "year"
                Case "month", "mm", "m" : Return "month"
                Case "day", "dd", "d" : Return "day"
                Case "hour", "hh" : Return "hour"
                Case "minute", "mi", "n" : Return "minute"
                Case "second", "ss", "s" : Return "second"
                Case "dayofyear", "dy", "y" : Return "dayofyear"
                Case "weekday", "dw" : Return "weekday"
                Case "week", "wk", "ww" : Return "week"
                Case "quarter", "qq", "q" : Return "quarter"
                Case "millisecond", "ms" : Return "millisecond"
            End Select
            Throw New SqlCeException("The datepart is not valid. [ " & part & " ]", 25900, Nothing)
        End Function

        Private Shared Function DatePartSql(ByVal part As String, ByVal x As String) As String
            Select Case part
                Case "year" : Return "CAST(strftime('%Y', " & x & ") AS INTEGER)"
                Case "month" : Return "CAST(strftime('%m', " & x & ") AS INTEGER)"
                Case "day" : Return "CAST(strftime('%d', " & x & ") AS INTEGER)"
                Case "hour" : Return "CAST(strftime('%H', " & x & ") AS INTEGER)"
                Case "minute" : Return "CAST(strftime('%M', " & x & ") AS INTEGER)"
                Case "second" : Return "CAST(strftime('%S', " & x & ") AS INTEGER)"
                Case "dayofyear" : Return "CAST(strftime('%j', " & x & ") AS INTEGER)"
                Case "weekday" : Return "(CAST(strftime('%w', " & x & ") AS INTEGER) + 1)"
                Case "week" : Return "(CAST(strftime('%W', " & x & ") AS INTEGER) + 1)"
                Case "quarter" : Return "((CAST(strftime('%m', " & x & ") AS INTEGER) + 2) / 3)"
                Case Else : Return "0"
            End Select
        End Function

        ''' <summary>A datetime argument: a literal is read as a date.</summary>
        Private Shared Function DateArg(ByVal e As Ex) As String
            Return Coerce(e, "datetime")
        End Function

        Private Function ParseArgs() As List(Of Ex)
            Dim args As New List(Of Ex)
            ExpectOp("(")
            If AcceptOp(")") Then Return args
            Do
                args.Add(ParseExpr())
            Loop While AcceptOp(",")
            ExpectOp(")")
            Return args
        End Function

        Private Function ParseFunction() As Ex
            Dim nameTok As Tok = Take()
            Dim name As String = nameTok.Value.ToUpperInvariant()
            Select Case name
                Case "CONVERT"
                    ExpectOp("(")
                    Dim target As String = ParseTypeName()
                    ExpectOp(",")
                    Dim e As Ex = ParseExpr()
                    Dim style As Integer = 0
                    If AcceptOp(",") Then
                        Dim s As Ex = ParseExpr()
                        Integer.TryParse(If(s.NumLit, "0"), style)
                    End If
                    ExpectOp(")")
                    Return ConvertSql(e, target, style)
                Case "CAST"
                    ExpectOp("(")
                    Dim e As Ex = ParseExpr()
                    ExpectKw("AS")
                    Dim target As String = ParseTypeName()
                    ExpectOp(")")
                    Return ConvertSql(e, target, 0)
                Case "COUNT", "COUNT_BIG"
                    ExpectOp("(")
                    Dim distinct As Boolean = Accept("DISTINCT")
                    Accept("ALL")
                    Dim inner As String
                    If AcceptOp("*") Then
                        inner = "*"
                    Else
                        inner = ParseExpr().Sql
                    End If
                    ExpectOp(")")
                    Return New Ex("count(" & If(distinct, "DISTINCT ", "") & inner & ")", If(name = "COUNT", "int", "bigint"))
                Case "SUM", "AVG", "MIN", "MAX"
                    ExpectOp("(")
                    Dim distinct As Boolean = Accept("DISTINCT")
                    Accept("ALL")
                    Dim e As Ex = ParseExpr()
                    ExpectOp(")")
                    Dim inner As String = If(distinct, "DISTINCT ", "") & e.Sql
                    Dim type As String = e.Type
                    Select Case name
                        Case "SUM"
                            If type = "real" Then type = "float"
                            If type = "smallint" OrElse type = "tinyint" OrElse type = "bit" Then type = "int"
                            Return New Ex("sum(" & inner & ")", type)
                        Case "AVG"
                            If type = "real" Then type = "float"
                            If type = "int" OrElse type = "smallint" OrElse type = "tinyint" OrElse type = "bigint" Then
                                Return New Ex("CAST(avg(" & inner & ") AS INTEGER)", If(type = "bigint", "bigint", "int"))
                            End If
                            Return New Ex("avg(" & inner & ")", type)
                        Case Else
                            Return New Ex(name.ToLowerInvariant() & "(" & inner & ")", type)
                    End Select
                Case "DATEPART", "DATENAME", "DATEADD", "DATEDIFF"
                    ExpectOp("(")
                    Dim part As String = DatePartCode(Take().Value)
                    ExpectOp(",")
                    Dim a As Ex = ParseExpr()
                    Dim b As Ex = Nothing
                    If AcceptOp(",") Then b = ParseExpr()
                    ExpectOp(")")
                    If name = "DATEPART" Then Return New Ex(DatePartSql(part, DateArg(a)), "int")
                    If name = "DATENAME" Then Return New Ex("CAST(" & DatePartSql(part, DateArg(a)) & " AS TEXT)", "nvarchar")
                    If b Is Nothing Then Throw ParseError()
                    If name = "DATEADD" Then
                        Dim unit As String = part
                        Dim n As String = "(" & a.Sql & ")"
                        If part = "quarter" Then
                            unit = "month"
                            n = "(" & n & " * 3)"
                        ElseIf part = "week" Then
                            unit = "day"
                            n = "(" & n & " * 7)"
                        ElseIf part = "dayofyear" OrElse part = "weekday" Then
                            unit = "day"
                        End If
                        Return New Ex("strftime('%Y-%m-%d %H:%M:%S', " & DateArg(b) & ", (" & n & ") || ' " & unit & "')", "datetime")
                    End If
                    ' DATEDIFF: boundaries crossed between a and b
                    Dim x As String = DateArg(a)
                    Dim y As String = DateArg(b)
                    Select Case part
                        Case "year" : Return New Ex("(" & DatePartSql("year", y) & " - " & DatePartSql("year", x) & ")", "int")
                        Case "quarter" : Return New Ex("((" & DatePartSql("year", y) & " - " & DatePartSql("year", x) & ") * 4 + " & DatePartSql("quarter", y) & " - " & DatePartSql("quarter", x) & ")", "int")
                        Case "month" : Return New Ex("((" & DatePartSql("year", y) & " - " & DatePartSql("year", x) & ") * 12 + " & DatePartSql("month", y) & " - " & DatePartSql("month", x) & ")", "int")
                        Case "hour" : Return New Ex("CAST(round((julianday(strftime('%Y-%m-%d %H:00:00', " & y & ")) - julianday(strftime('%Y-%m-%d %H:00:00', " & x & "))) * 24) AS INTEGER)", "int")
                        Case "minute" : Return New Ex("CAST(round((julianday(strftime('%Y-%m-%d %H:%M:00', " & y & ")) - julianday(strftime('%Y-%m-%d %H:%M:00', " & x & "))) * 1440) AS INTEGER)", "int")
                        Case "second" : Return New Ex("CAST(round((julianday(" & y & ") - julianday(" & x & ")) * 86400) AS INTEGER)", "int")
                        Case "week" : Return New Ex("CAST((julianday(date(" & y & ", '-' || strftime('%w', " & y & ") || ' days')) - julianday(date(" & x & ", '-' || strftime('%w', " & x & ") || ' days'))) / 7 AS INTEGER)", "int")
                        Case Else : Return New Ex("CAST(julianday(date(" & y & ")) - julianday(date(" & x & ")) AS INTEGER)", "int")
                    End Select
            End Select
            Dim args As List(Of Ex) = ParseArgs()
            Dim a0 As Ex = If(args.Count > 0, args(0), New Ex("NULL"))
            Select Case name
                Case "NEWID"
                    Return New Ex(NewIdSql, "uniqueidentifier")
                Case "GETDATE", "GETUTCDATE", "SYSDATETIME"
                    If name = "GETUTCDATE" Then Return New Ex("strftime('%Y-%m-%d %H:%M:%S', 'now')", "datetime")
                    Return New Ex(GetDateSql, "datetime")
                Case "ISNULL", "COALESCE"
                    Dim type As String = ""
                    Dim parts As New List(Of String)
                    For Each a As Ex In args
                        If type = "" Then type = CompareType(a)
                    Next
                    For Each a As Ex In args
                        If type = "" AndAlso a.Type <> "" Then type = a.Type
                    Next
                    For Each a As Ex In args
                        parts.Add(Coerce(a, type))
                    Next
                    Return New Ex("coalesce(" & String.Join(", ", parts.ToArray()) & ")", type)
                Case "NULLIF"
                    Return New Ex("nullif(" & Coerce(a0, CompareType(args(1))) & ", " & Coerce(args(1), CompareType(a0)) & ")", a0.Type)
                Case "ROUND"
                    Dim digits As String = If(args.Count > 1, args(1).Sql, "0")
                    Dim truncate As Boolean = args.Count > 2 AndAlso args(2).Sql <> "0"
                    Dim type As String = a0.Type
                    If type = "real" Then type = "float"
                    Dim body As String
                    If truncate Then
                        body = "(CAST(" & a0.Sql & " * " & Pow10Sql(digits) & " AS INTEGER) * 1.0 / " & Pow10Sql(digits) & ")"
                    Else
                        body = "round(" & a0.Sql & ", " & digits & ")"
                    End If
                    If type = "int" OrElse type = "smallint" OrElse type = "tinyint" OrElse type = "bigint" Then
                        If digits.StartsWith("-") Then
                            Return New Ex("CAST(round(" & a0.Sql & " / " & Pow10Sql(digits.Substring(1)) & ".0) * " & Pow10Sql(digits.Substring(1)) & " AS INTEGER)", type)
                        End If
                        Return New Ex("CAST(" & body & " AS INTEGER)", type)
                    End If
                    Return New Ex(body, type)
                Case "ABS", "SIGN"
                    Return New Ex(name.ToLowerInvariant() & "(" & a0.Sql & ")", a0.Type)
                Case "FLOOR", "CEILING"
                    Dim op As String = If(name = "FLOOR", "<", ">")
                    Dim adj As String = If(name = "FLOOR", " - 1", " + 1")
                    Return New Ex("(CASE WHEN " & a0.Sql & " " & op & " CAST(" & a0.Sql & " AS INTEGER) THEN CAST(" & a0.Sql & " AS INTEGER)" & adj &
                                  " ELSE CAST(" & a0.Sql & " AS INTEGER) END)", If(a0.Type = "real", "float", a0.Type))
                Case "LEN"
                    Return New Ex("length(rtrim(" & a0.Sql & "))", "int")
                Case "DATALENGTH"
                    Return New Ex("(CASE WHEN typeof(" & a0.Sql & ") = 'text' THEN 2 * length(" & a0.Sql & ") ELSE length(CAST(" & a0.Sql & " AS BLOB)) END)", "int")
                Case "SUBSTRING"
                    Return New Ex("substr(" & a0.Sql & ", " & args(1).Sql & ", " & args(2).Sql & ")", "nvarchar")
                Case "LEFT"
                    Return New Ex("substr(" & a0.Sql & ", 1, " & args(1).Sql & ")", "nvarchar")
                Case "RIGHT"
                    Return New Ex("(CASE WHEN " & args(1).Sql & " >= length(" & a0.Sql & ") THEN " & a0.Sql & " ELSE substr(" & a0.Sql & ", -(" & args(1).Sql & ")) END)", "nvarchar")
                Case "CHARINDEX"
                    If args.Count > 2 Then
                        Return New Ex("(CASE WHEN instr(substr(" & args(1).Sql & ", " & args(2).Sql & "), " & a0.Sql & ") = 0 THEN 0 ELSE instr(substr(" & args(1).Sql & ", " & args(2).Sql & "), " & a0.Sql & ") + " & args(2).Sql & " - 1 END)", "int")
                    End If
                    Return New Ex("instr(" & args(1).Sql & ", " & a0.Sql & ")", "int")
                Case "UPPER", "LOWER", "LTRIM", "RTRIM", "REPLACE", "TRIM"
                    Dim parts As New List(Of String)
                    For Each a As Ex In args
                        parts.Add(a.Sql)
                    Next
                    Return New Ex(name.ToLowerInvariant() & "(" & String.Join(", ", parts.ToArray()) & ")", "nvarchar")
                Case "SPACE"
                    Return New Ex("substr(printf('%' || (" & a0.Sql & ") || 's', ''), 1)", "nvarchar")
                Case "REPLICATE"
                    Return New Ex("replace(substr(printf('%' || (" & args(1).Sql & ") || 's', ''), 1), ' ', " & a0.Sql & ")", "nvarchar")
                Case "YEAR", "MONTH", "DAY"
                    Return New Ex(DatePartSql(name.ToLowerInvariant(), DateArg(a0)), "int")
                Case "SCOPE_IDENTITY", "IDENT_CURRENT"
                    Return NewParam(New Tok() With {.Kind = TK.Param, .Value = "@@IDENTITY", .Text = "@@IDENTITY"})
                Case Else
                    Dim parts As New List(Of String)
                    For Each a As Ex In args
                        parts.Add(a.Sql)
                    Next
                    Return New Ex(IdentSql(nameTok) & "(" & String.Join(", ", parts.ToArray()) & ")", If(args.Count > 0, a0.Type, ""))
            End Select
        End Function

        Private Shared Function Pow10Sql(ByVal digits As String) As String
            Dim n As Integer
            If Integer.TryParse(digits.Trim(), n) AndAlso n >= 0 AndAlso n < 19 Then
                Return "1" & New String("0"c, n)
            End If
            Return "1"
        End Function

#End Region

    End Class

End Namespace
