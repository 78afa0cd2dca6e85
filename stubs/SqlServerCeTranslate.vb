' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: translation of the SQL CE
' dialect into SQLite. Written for this project (not the vendor's code).
'
' The text (one statement) is split into tokens and rebuilt for SQLite, knowing the SQL CE type of
' every column (kept as the declared type of the SQLite column, e.g. "uniqueidentifier ROWGUIDCOL",
' "national character varying (40)", "int IDENTITY (1, 1)"). It reads what the program sends: CREATE
' TABLE, a one-row INSERT ... VALUES, UPDATE, DELETE and SELECT with INNER JOIN, WHERE and ORDER BY;
' other statements, clauses, operators and functions get SQL CE's parse error. What it changes:
'  - CREATE TABLE: ROWGUIDCOL / IDENTITY kept in the declared type, DEFAULT NEWID() as an SQLite
'    expression, IDENTITY filled by a trigger, text and GUID columns compare without case.
'  - a string literal or parameter met with a column (=, <, INSERT VALUES, UPDATE SET) is stored as
'    that column keeps its values: datetime 'yyyy-MM-dd HH:mm:ss' (from 'MM-dd-yyyy', 'H:m'),
'    uniqueidentifier upper case, bit 0/1 (-1 is true).
'  - "+" between strings becomes "||"; CONVERT(nvarchar, date, 3 or 108), NEWID, ROUND, COUNT, MIN,
'    MAX, SUM, COALESCE and searched CASE.
'  - each SELECT column gets the SQL CE type of its expression, so the reader types its values.

Imports System.Globalization
Imports System.Text
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    ''' <summary>A parameter a translated statement binds: by position ("?") or by name ("@x").</summary>
    Public Class SqlCeParamRef
        ''' <summary>Index among the command's parameters for "?" (-1 for a named one).</summary>
        Public Position As Integer = -1
        ''' <summary>Name for "@x" (without the "@").</summary>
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

        ''' <summary>Translates a SQL CE statement into SQLite statements (a CREATE TABLE with an IDENTITY
        ''' column adds its trigger). conn gives the tables' column types (may be Nothing: types unknown).</summary>
        Public Shared Function Translate(ByVal sql As String, ByVal conn As SqlCeConnection) As List(Of SqlCeStatement)
            Return New SqlCeTranslator(sql, SchemaOf(conn)).TranslateAll()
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

        ''' <summary>SQLite expression giving a new upper-case GUID text (NEWID()).</summary>
        Public Const NewIdSql As String =
            "(hex(randomblob(4)) || '-' || hex(randomblob(2)) || '-4' || substr(hex(randomblob(2)), 2) || '-' || " &
            "substr('89AB', 1 + (abs(random()) % 4), 1) || substr(hex(randomblob(2)), 2) || '-' || hex(randomblob(6)))"

#End Region

#Region "Schema"

        Friend Class Schema
            Public Version As Long = -1
            Public Tables As New Dictionary(Of String, List(Of SourceColumn))(StringComparer.OrdinalIgnoreCase)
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
            Param
            Op
            EOF
        End Enum

        Private Class Tok
            Public Kind As TK
            Public Text As String = ""      ' as written
            Public Value As String = ""     ' identifier, string unescaped, operator

            Public Function IsKw(ByVal ParamArray words As String()) As Boolean
                If Kind <> TK.Ident Then Return False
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
                Dim t As New Tok()
                Dim start As Integer = i
                If c = "'"c Then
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
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c)
                        i += 1
                    End While
                    t.Kind = TK.Ident
                    t.Value = s.Substring(start, i - start)
                ElseIf c = "?"c Then
                    i += 1
                    t.Kind = TK.Param
                    t.Value = "?"
                ElseIf c = "@"c Then
                    i += 1
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c)
                        i += 1
                    End While
                    t.Kind = TK.Param
                    t.Value = s.Substring(start, i - start)
                Else
                    ' A bracketed [name] or a double-quoted identifier, both of which SQL CE
                    ' accepts, becomes single-character operator tokens here, so the parser raises
                    ' its parse error on any statement that uses one.
                    Dim two As String = If(i + 1 < n, s.Substring(i, 2), "")
                    If two = "<=" OrElse two = ">=" OrElse two = "<>" Then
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
            Return m_Toks(Math.Min(m_Pos + ahead, m_Toks.Count - 1))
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

#End Region

#Region "Statements"

        Private Function TranslateAll() As List(Of SqlCeStatement)
            Dim result As New List(Of SqlCeStatement)
            m_Stmt = New SqlCeStatement()
            Dim extra As List(Of String) = Nothing
            m_Stmt.Sql = TranslateStatement(extra)
            If Peek().Kind <> TK.EOF Then Throw ParseError()
            result.Add(m_Stmt)
            If extra IsNot Nothing Then
                For Each x As String In extra
                    Dim st As New SqlCeStatement()
                    st.Sql = x
                    result.Add(st)
                Next
            End If
            Return result
        End Function

        ''' <summary>The statement's SQLite text.</summary>
        Private Function TranslateStatement(ByRef extra As List(Of String)) As String
            Dim t As Tok = Peek()
            If t.IsKw("SELECT") Then
                Dim r As SelectResult = TranslateSelect()
                m_Stmt.IsQuery = True
                m_Stmt.ColumnTypes = r.Types
                m_Stmt.ColumnSources = r.Sources
                m_FirstSelect = r
                Return r.Sql
            End If
            If t.IsKw("INSERT") Then Return TranslateInsert()
            If t.IsKw("UPDATE") Then Return TranslateUpdate()
            If t.IsKw("DELETE") Then Return TranslateDelete()
            If t.IsKw("CREATE") AndAlso Peek(1).IsKw("TABLE") Then Return TranslateCreateTable(extra)
            Throw ParseError()
        End Function

        ''' <summary>T or T.c: the parts.</summary>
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

        Private Function ColumnsOf(ByVal table As String) As List(Of SourceColumn)
            Dim cols As List(Of SourceColumn) = Nothing
            If m_Schema.Tables.TryGetValue(table, cols) Then Return cols
            Return New List(Of SourceColumn)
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
                    If qualifier <> "" AndAlso Not String.Equals(e.Table, qualifier, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim c As SourceColumn = FindColumn(e.Columns, name)
                    If c IsNot Nothing Then Return c
                Next
            Next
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
            Dim sb As New StringBuilder("INSERT INTO ")
            sb.Append(table)
            Dim targets As New List(Of String)
            ExpectOp("(")
            Dim names As New List(Of String)
            Do
                Dim parts As List(Of Tok) = ParseDottedName()
                Dim colTok As Tok = parts(parts.Count - 1)
                names.Add(colTok.Value)
                Dim c As SourceColumn = FindColumn(tableCols, colTok.Value)
                targets.Add(If(c Is Nothing, "", c.CeType))
            Loop While AcceptOp(",")
            ExpectOp(")")
            sb.Append(" (").Append(String.Join(", ", names.ToArray())).Append(")")
            ExpectKw("VALUES")
            sb.Append(" VALUES (")
            ExpectOp("(")
            Dim i As Integer = 0
            Do
                Dim e As Ex = ParseExpr()
                If i > 0 Then sb.Append(", ")
                sb.Append(Coerce(e, If(i < targets.Count, targets(i), "")))
                i += 1
            Loop While AcceptOp(",")
            ExpectOp(")")
            sb.Append(")")
            m_Stmt.CountsRows = True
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
            sb.Append(table)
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
                sb.Append(colTok.Value).Append(" = ").Append(Coerce(e, If(c Is Nothing, "", c.CeType)))
            Loop While AcceptOp(",")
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
            sb.Append(table)
            If Accept("WHERE") Then sb.Append(" WHERE ").Append(ParseExpr().Sql)
            m_Scopes.Remove(scope)
            m_Stmt.CountsRows = True
            Return sb.ToString()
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
                defs.Add(ColumnDef(table, extra))
            Loop While AcceptOp(",")
            ExpectOp(")")
            Return "CREATE TABLE " & table & " (" & String.Join(", ", defs.ToArray()) & ")"
        End Function

        ''' <summary>REFERENCES T(c).</summary>
        Private Function ReferencesClause() As String
            ExpectKw("REFERENCES")
            Dim parts As List(Of Tok) = ParseDottedName()
            ExpectOp("(")
            Dim col As Tok = Take()
            ExpectOp(")")
            Return "REFERENCES " & parts(parts.Count - 1).Value & "(" & col.Value & ")"
        End Function

        ''' <summary>A column definition; the declared type keeps the SQL CE type and its ROWGUIDCOL /
        ''' IDENTITY flags; an IDENTITY column is filled by a trigger (added to extra).</summary>
        Private Function ColumnDef(ByVal table As String, ByVal extra As List(Of String)) As String
            Dim nameTok As Tok = Take()
            If nameTok.Kind <> TK.Ident Then Throw ParseError()
            Dim typeWords As New List(Of String)
            While Peek().Kind = TK.Ident AndAlso Not Peek().IsKw("NOT", "NULL", "DEFAULT", "PRIMARY", "REFERENCES", "IDENTITY", "ROWGUIDCOL")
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
                If t.IsOp(",") OrElse t.IsOp(")") OrElse t.Kind = TK.EOF Then Exit Do
                If Accept("ROWGUIDCOL") Then
                    rowGuid = True
                ElseIf Accept("IDENTITY") Then
                    ExpectOp("(")
                    Dim seed As Ex = ParseExpr()
                    ExpectOp(",")
                    Dim inc As Ex = ParseExpr()
                    ExpectOp(")")
                    identity = seed.Sql & ", " & inc.Sql
                ElseIf Accept("NOT") Then
                    ExpectKw("NULL")
                    notNull = True
                ElseIf Accept("NULL") Then
                ElseIf Accept("PRIMARY") Then
                    ExpectKw("KEY")
                    cons.Add("PRIMARY KEY")
                ElseIf Accept("DEFAULT") Then
                    cons.Add("DEFAULT " & DefaultSql(ParseUnary(), ceType))
                ElseIf t.IsKw("REFERENCES") Then
                    cons.Add(ReferencesClause())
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
            sb.Append(nameTok.Value).Append(" ").Append(decl)
            If ceType = "nvarchar" OrElse ceType = "uniqueidentifier" Then
                ' SQLite's NOCASE folds only the ASCII letters A to Z, so 'É' and 'é' still
                ' compare as different here, while SQL CE's default case-insensitive collation
                ' treats them as equal.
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
                ' The trigger fills a NULL identity with one increment above the largest value in
                ' the table, or with the seed when the table is empty (seed 1, inc 1 gives 1, then
                ' 2, then 3). If the row holding the top value is deleted, that value is handed
                ' out again, and an explicitly supplied value is kept. SQL CE keeps its own
                ' counter, does not reuse identity values and refuses an explicit value unless
                ' IDENTITY_INSERT is on.
                extra.Add("CREATE TRIGGER " & QuoteIdent("ce_identity_" & table & "_" & nameTok.Value) &
                          " AFTER INSERT ON " & tab & " FOR EACH ROW WHEN NEW." & col & " IS NULL BEGIN UPDATE " & tab &
                          " SET " & col & " = (SELECT COALESCE(MAX(" & col & "), (" & seed & ") - (" & inc & ")) + (" & inc &
                          ") FROM " & tab & ") WHERE rowid = NEW.rowid; END")
            End If
            Return sb.ToString()
        End Function

        Private Function DefaultSql(ByVal e As Ex, ByVal ceType As String) As String
            If e.StrLit IsNot Nothing OrElse e.NumLit IsNot Nothing Then Return Coerce(e, ceType)
            Return "(" & e.Sql & ")"
        End Function

#End Region

#Region "SELECT"

        ''' <summary>A SELECT with its ORDER BY.</summary>
        Private Function TranslateSelect() As SelectResult
            ExpectKw("SELECT")
            Dim res As New SelectResult()
            Dim sb As New StringBuilder("SELECT ")
            If Accept("DISTINCT") Then sb.Append("DISTINCT ")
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
                    depth -= 1
                ElseIf depth = 0 AndAlso t.IsKw("FROM") Then
                    fromAt = k
                    Exit While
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
                items.Add(SelectItem(scope, res))
            Loop While AcceptOp(",")
            If m_Pos <> listEnd Then Throw ParseError()
            m_Pos = afterFrom
            sb.Append(String.Join(", ", items.ToArray()))
            If fromSql <> "" Then sb.Append(" ").Append(fromSql)
            If Accept("WHERE") Then sb.Append(" WHERE ").Append(ParseExpr().Sql)
            If Accept("ORDER") Then
                ExpectKw("BY")
                sb.Append(" ORDER BY ")
                Dim first As Boolean = True
                Do
                    Dim e As Ex = ParseExpr()
                    If Not first Then sb.Append(", ")
                    first = False
                    sb.Append(e.Sql)
                    ' Only DESC is read after a sort key. An explicit ASC stays unread before the
                    ' end of the statement, so TranslateAll raises the parse error, though SQL CE
                    ' accepts ASC.
                    If Accept("DESC") Then sb.Append(" DESC")
                Loop While AcceptOp(",")
            End If
            m_Scopes.Remove(scope)
            res.Sql = sb.ToString()
            Return res
        End Function

        Private Function SelectItem(ByVal scope As List(Of ScopeEntry), ByVal res As SelectResult) As String
            If AcceptOp("*") Then
                For Each e As ScopeEntry In scope
                    AddAll(res, e)
                Next
                Return "*"
            End If
            Dim expr As Ex = ParseExpr()
            Dim aliasName As String = Nothing
            If Accept("AS") Then aliasName = Take().Value
            res.Types.Add(expr.Type)
            res.Sources.Add(expr.Column)
            Dim name As String = If(aliasName, expr.ColumnName)
            res.Names.Add(name)
            Dim sql As String = expr.Sql
            If aliasName IsNot Nothing OrElse expr.ColumnName = "" Then sql &= " AS " & QuoteIdent(name)
            Return sql
        End Function

        Private Shared Sub AddAll(ByVal res As SelectResult, ByVal e As ScopeEntry)
            For Each c As SourceColumn In e.Columns
                res.Types.Add(c.CeType)
                res.Names.Add(c.Name)
                res.Sources.Add(c)
            Next
        End Sub

        ''' <summary>FROM t INNER JOIN u ON ..., registering each table.</summary>
        Private Function ParseFrom(ByVal scope As List(Of ScopeEntry)) As String
            ExpectKw("FROM")
            Dim sb As New StringBuilder("FROM ")
            sb.Append(TableSource(scope))
            While Accept("INNER")
                ExpectKw("JOIN")
                sb.Append(" INNER JOIN ").Append(TableSource(scope))
                ExpectKw("ON")
                sb.Append(" ON ").Append(ParseExpr().Sql)
            End While
            Return sb.ToString()
        End Function

        Private Function TableSource(ByVal scope As List(Of ScopeEntry)) As String
            Dim parts As List(Of Tok) = ParseDottedName()
            Dim entry As New ScopeEntry()
            entry.Table = parts(parts.Count - 1).Value
            entry.Columns = ColumnsOf(entry.Table)
            scope.Add(entry)
            Return entry.Table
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
                        Dim d As Date
                        If SqlCeTypes.TryParseDate(e.StrLit, d) Then Return QuoteStr(SqlCeTypes.DateText(d))
                        Throw New SqlCeException("There was a syntax error in the date format. [ expression = " & e.StrLit & " ]", 25933, Nothing)
                    Case "uniqueidentifier"
                        Dim g As Guid
                        If Guid.TryParse(e.StrLit.Trim(), g) Then Return QuoteStr(SqlCeTypes.GuidText(g))
                End Select
                Return e.Sql
            End If
            If e.NumLit IsNot Nothing AndAlso target = "bit" Then
                Dim n As Double
                If Double.TryParse(e.NumLit, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return If(n <> 0, "1", "0")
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
            Dim left As Ex = ParsePredicate()
            While Accept("AND")
                Dim right As Ex = ParsePredicate()
                left = New Ex(left.Sql & " AND " & right.Sql, "bit")
            End While
            Return left
        End Function

        Private Shared Function CompareType(ByVal e As Ex) As String
            ' The type a literal on the other side is stored as: a column's or an expression's type.
            If e.StrLit IsNot Nothing OrElse e.NumLit IsNot Nothing OrElse e.Param IsNot Nothing Then Return ""
            Return e.Type
        End Function

        Private Function ParsePredicate() As Ex
            Dim left As Ex = ParseAdditive()
            Dim t As Tok = Peek()
            If t.IsOp("=", "<>", "<", "<=", ">=") Then
                Take()
                Dim right As Ex = ParseAdditive()
                Dim ls As String = Coerce(left, CompareType(right))
                Dim rs As String = Coerce(right, CompareType(left))
                Return New Ex(ls & " " & t.Value & " " & rs, "bit")
            End If
            If Accept("LIKE") Then
                Dim right As Ex = ParseAdditive()
                Return New Ex(left.Sql & " LIKE " & right.Sql, "bit")
            End If
            Return left
        End Function

        Private Shared Function IsText(ByVal e As Ex) As Boolean
            Return e.StrLit IsNot Nothing OrElse e.Type = "nvarchar"
        End Function

        Private Shared ReadOnly Precedence As String() = {"float", "real", "int", "smallint", "bit"}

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
            Dim left As Ex = ParseUnary()
            While Peek().IsOp("+", "-")
                Dim op As String = Take().Value
                Dim right As Ex = ParseUnary()
                If op = "+" AndAlso (IsText(left) OrElse IsText(right)) Then
                    left = New Ex(left.Sql & " || " & right.Sql, "nvarchar")
                Else
                    left = New Ex(left.Sql & " " & op & " " & right.Sql, NumericResult(left.Type, right.Type))
                End If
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
            Return ParsePrimary()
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
                Dim name As String = t.Value.TrimStart("@"c)
                For Each p As SqlCeParamRef In m_Stmt.Params
                    If p.Position < 0 AndAlso String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then ref = p
                Next
                If ref Is Nothing Then
                    ref = New SqlCeParamRef()
                    ref.Name = name
                    ref.SqliteName = "@" & name
                    m_Stmt.Params.Add(ref)
                End If
            End If
            Dim e As New Ex(ref.SqliteName)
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
                    If t.Value.Contains("e") OrElse t.Value.Contains("E") OrElse t.Value.Contains(".") Then
                        e.Type = "float"
                    Else
                        e.Type = "int"
                    End If
                    Return e
                Case TK.Str
                    Take()
                    Dim e As New Ex(QuoteStr(t.Value), "nvarchar")
                    e.StrLit = t.Value
                    Return e
                Case TK.Param
                    Take()
                    Return NewParam(t)
                Case TK.Op
                    If t.IsOp("(") Then
                        Take()
                        Dim inner As Ex = ParseExpr()
                        ExpectOp(")")
                        If inner.Column IsNot Nothing OrElse inner.ColumnName <> "" OrElse inner.StrLit IsNot Nothing OrElse
                           inner.NumLit IsNot Nothing OrElse inner.Param IsNot Nothing Then Return inner
                        Return New Ex("(" & inner.Sql & ")", inner.Type)
                    End If
                    Throw ParseError()
                Case TK.Ident
                    If t.IsKw("CASE") Then Return ParseCase()
                    If Peek(1).IsOp("(") Then Return ParseFunction()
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
                sql = qualifier & "." & nameTok.Value
            Else
                sql = nameTok.Value
            End If
            Dim c As SourceColumn = ResolveColumn(qualifier, nameTok.Value)
            Dim e As New Ex(sql, If(c Is Nothing, "", c.CeType))
            e.Column = c
            e.ColumnName = nameTok.Value
            Return e
        End Function

        ''' <summary>CASE WHEN ... THEN ... [ELSE ...] END.</summary>
        Private Function ParseCase() As Ex
            ExpectKw("CASE")
            Dim sb As New StringBuilder("CASE")
            Dim type As String = ""
            While Accept("WHEN")
                sb.Append(" WHEN ").Append(ParseExpr().Sql)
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

        ''' <summary>A datetime shown as text in CONVERT's style 3 (dd/mm/yy) or 108 (hh:mi:ss).</summary>
        Private Function DateStyleSql(ByVal x As String, ByVal style As String) As String
            Select Case style
                Case "3" : Return "(strftime('%d/%m/', " & x & ") || substr(strftime('%Y', " & x & "), 3, 2))"
                Case "108" : Return "(strftime('%H:%M:%S', " & x & "))"
            End Select
            ' Any other style, or a style that is not a number literal, gives a parse error here,
            ' though SQL CE's CONVERT also accepts its other date styles such as 101 or 120.
            Throw ParseError()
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
                    ' CONVERT(nvarchar(n), date, style)
                    ExpectOp("(")
                    ExpectKw("nvarchar")
                    If AcceptOp("(") Then
                        Take()
                        ExpectOp(")")
                    End If
                    ExpectOp(",")
                    Dim e As Ex = ParseExpr()
                    ExpectOp(",")
                    Dim style As Ex = ParseExpr()
                    ExpectOp(")")
                    Return New Ex(DateStyleSql(e.Sql, style.NumLit), "nvarchar")
                Case "COUNT"
                    ExpectOp("(")
                    Dim inner As String
                    If AcceptOp("*") Then
                        inner = "*"
                    Else
                        inner = ParseExpr().Sql
                    End If
                    ExpectOp(")")
                    Return New Ex("count(" & inner & ")", "int")
            End Select
            Dim args As List(Of Ex) = ParseArgs()
            Dim a0 As Ex = If(args.Count > 0, args(0), New Ex("NULL"))
            Select Case name
                Case "SUM", "MIN", "MAX"
                    Dim type As String = a0.Type
                    If name = "SUM" AndAlso type = "real" Then type = "float"
                    Return New Ex(name.ToLowerInvariant() & "(" & a0.Sql & ")", type)
                Case "NEWID"
                    Return New Ex(NewIdSql, "uniqueidentifier")
                Case "COALESCE"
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
                Case "ROUND"
                    Dim type As String = a0.Type
                    If type = "real" Then type = "float"
                    Dim body As String = "round(" & a0.Sql & ", " & args(1).Sql & ")"
                    If type = "int" Then Return New Ex("CAST(" & body & " AS INTEGER)", type)
                    Return New Ex(body, type)
            End Select
            Throw ParseError()
        End Function

#End Region

    End Class

End Namespace
