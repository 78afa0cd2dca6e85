' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: running a translated batch
' and reading its rows with SQL CE's types. Written for this project (not the vendor's code).

Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    ''' <summary>A command's translated statements with the parameters to bind, run one at a time.</summary>
    Friend Class SqlCeBatch
        Friend ReadOnly Command As SqlCeCommand
        Friend ReadOnly Statements As List(Of SqlCeStatement)
        Friend Position As Integer
        Friend RecordsAffected As Integer = -1

        Friend Sub New(ByVal cmd As SqlCeCommand, ByVal stmts As List(Of SqlCeStatement))
            Command = cmd
            Statements = stmts
        End Sub

        Private Function NewSqliteCommand(ByVal st As SqlCeStatement) As SqliteCommand
            Dim conn As SqlCeConnection = Command.Connection
            Dim sc As SqliteCommand = conn.SqliteConnection.CreateCommand()
            sc.CommandText = st.Sql
            If conn.CurrentTransaction IsNot Nothing Then sc.Transaction = conn.CurrentTransaction.Inner
            For i As Integer = 0 To st.Params.Count - 1
                Dim ref As SqlCeParamRef = st.Params(i)
                Dim p As SqlCeParameter = Nothing
                If ref.Position >= 0 Then
                    If ref.Position < Command.Parameters.Count Then p = Command.Parameters(ref.Position)
                Else
                    Dim k As Integer = Command.Parameters.IndexOf(ref.Name)
                    If k >= 0 Then p = Command.Parameters(k)
                End If
                If p Is Nothing Then
                    Throw New SqlCeException("A parameter is missing. [ Parameter ordinal = " & (i + 1).ToString() & " ]", 25000, Nothing)
                End If
                sc.Parameters.Add(New SqliteParameter(ref.SqliteName, SqlCeTypes.ToStorage(p.Value, ref.TargetType)))
            Next
            Return sc
        End Function

        Friend CurrentSources As List(Of SqlCeTranslator.SourceColumn)

        ''' <summary>Runs the remaining statements up to the next one that gives rows, and opens it.</summary>
        Friend Function NextQuery(ByRef columnTypes As List(Of String)) As SqliteDataReader
            While Position < Statements.Count
                Dim st As SqlCeStatement = Statements(Position)
                Position += 1
                Dim sc As SqliteCommand = NewSqliteCommand(st)
                If st.IsQuery Then
                    columnTypes = st.ColumnTypes
                    CurrentSources = st.ColumnSources
                    Return sc.ExecuteReader()
                End If
                Dim n As Integer = sc.ExecuteNonQuery()
                sc.Dispose()
                If st.CountsRows Then
                    If RecordsAffected < 0 Then RecordsAffected = 0
                    RecordsAffected += n
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>Runs every statement; the rows affected by INSERT, UPDATE and DELETE.</summary>
        Friend Function RunAll() As Integer
            Dim types As List(Of String) = Nothing
            Do
                Dim r As SqliteDataReader = NextQuery(types)
                If r Is Nothing Then Exit Do
                r.Close()
            Loop
            Return RecordsAffected
        End Function
    End Class

    ''' <summary>Rows of a query, with values typed as SQL CE gives them.</summary>
    Public Class SqlCeDataReader
        Inherits DbDataReader

        Private ReadOnly m_Batch As SqlCeBatch
        Private ReadOnly m_Behavior As CommandBehavior
        Private m_Reader As SqliteDataReader
        Private m_Types As String()
        Private m_Names As String()
        Private m_Row As Object()
        Private m_Pending As Object()   ' first row, read ahead to learn the types of expressions
        Private m_Closed As Boolean
        Private m_HasRows As Boolean
        Private m_Sources As List(Of SqlCeTranslator.SourceColumn)

        Friend Sub New(ByVal batch As SqlCeBatch, ByVal behavior As CommandBehavior)
            m_Batch = batch
            m_Behavior = behavior
            batch.Command.Connection.OpenReaders.Add(Me)
            Try
                OpenNext()
            Catch
                Close(False)
                Throw
            End Try
        End Sub

        Private Sub OpenNext()
            If m_Reader IsNot Nothing Then
                m_Reader.Close()
                m_Reader = Nothing
            End If
            m_Row = Nothing
            m_Pending = Nothing
            m_HasRows = False
            Dim declared As List(Of String) = Nothing
            m_Reader = m_Batch.NextQuery(declared)
            m_Sources = m_Batch.CurrentSources
            If m_Reader Is Nothing Then
                m_Types = New String() {}
                m_Names = New String() {}
                Return
            End If
            Dim n As Integer = m_Reader.FieldCount
            ReDim m_Types(n - 1)
            ReDim m_Names(n - 1)
            For i As Integer = 0 To n - 1
                m_Names(i) = m_Reader.GetName(i)
                Dim t As String = ""
                If declared IsNot Nothing AndAlso i < declared.Count Then t = declared(i)
                If String.IsNullOrEmpty(t) Then t = SqlCeTypes.CeTypeOfDeclared(m_Reader.GetDataTypeName(i))
                m_Types(i) = t
            Next
            If m_Reader.Read() Then
                m_HasRows = True
                m_Pending = RawRow()
                For i As Integer = 0 To n - 1
                    If m_Types(i) = "" Then m_Types(i) = SqlCeTypes.CeTypeOfValue(m_Pending(i))
                Next
            End If
            For i As Integer = 0 To n - 1
                If m_Types(i) = "" Then m_Types(i) = "nvarchar"
            Next
        End Sub

        Private Function RawRow() As Object()
            Dim n As Integer = m_Reader.FieldCount
            Dim row(n - 1) As Object
            For i As Integer = 0 To n - 1
                Dim v As Object
                Try
                    v = m_Reader.GetValue(i)
                Catch
                    Try
                        v = m_Reader.GetString(i)
                    Catch
                        v = DBNull.Value
                    End Try
                End Try
                row(i) = v
            Next
            Return row
        End Function

        Public Overrides Function Read() As Boolean
            If m_Closed OrElse m_Reader Is Nothing Then Return False
            Dim raw As Object()
            If m_Pending IsNot Nothing Then
                raw = m_Pending
                m_Pending = Nothing
            Else
                Try
                    If Not m_Reader.Read() Then
                        m_Row = Nothing
                        Return False
                    End If
                Catch ex As Exception
                    Throw SqlCeException.From(ex)
                End Try
                raw = RawRow()
            End If
            Dim row(raw.Length - 1) As Object
            For i As Integer = 0 To raw.Length - 1
                row(i) = SqlCeTypes.FromStorage(raw(i), m_Types(i))
            Next
            m_Row = row
            Return True
        End Function

        Public Overrides Function NextResult() As Boolean
            If m_Closed Then Return False
            Try
                OpenNext()
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
            Return m_Reader IsNot Nothing
        End Function

        Public Overrides Sub Close()
            Close(True)
        End Sub

        ''' <summary>Closes the reader; runRest: run the batch's statements after the last result.</summary>
        Friend Overloads Sub Close(ByVal runRest As Boolean)
            If m_Closed Then Return
            m_Closed = True
            Try
                ' The statements after the last result still run, as a batch would.
                If m_Reader IsNot Nothing Then m_Reader.Close()
                m_Reader = Nothing
                If runRest AndAlso m_Batch.Command.Connection.State = ConnectionState.Open Then
                    Dim types As List(Of String) = Nothing
                    Do
                        Dim r As SqliteDataReader = m_Batch.NextQuery(types)
                        If r Is Nothing Then Exit Do
                        r.Close()
                    Loop
                End If
            Finally
                m_Batch.Command.Connection.OpenReaders.Remove(Me)
                If (m_Behavior And CommandBehavior.CloseConnection) <> 0 Then m_Batch.Command.Connection.Close()
            End Try
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return m_Closed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return m_Batch.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return m_HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return m_Names.Length
            End Get
        End Property

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return m_Names(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            For i As Integer = 0 To m_Names.Length - 1
                If String.Equals(m_Names(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        ''' <summary>SQL CE's type name of a column: nvarchar, bit, datetime, uniqueidentifier, real, int...</summary>
        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return m_Types(ordinal)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return SqlCeTypes.ClrTypeOf(m_Types(ordinal))
        End Function

        Public Overrides Function GetProviderSpecificFieldType(ByVal ordinal As Integer) As Type
            Return GetFieldType(ordinal)
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            If m_Row Is Nothing Then Throw New InvalidOperationException("No data exists for the row/column.")
            Return m_Row(ordinal)
        End Function

        Public Overrides Function GetProviderSpecificValue(ByVal ordinal As Integer) As Object
            Return GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values As Object()) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return CBool(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return CByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Dim b As Byte() = DirectCast(GetValue(ordinal), Byte())
            If buffer Is Nothing Then Return b.Length
            Dim n As Integer = CInt(Math.Max(0, Math.Min(length, b.Length - dataOffset)))
            Array.Copy(b, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return CStr(GetValue(ordinal))(0)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Dim s As String = CStr(GetValue(ordinal))
            If buffer Is Nothing Then Return s.Length
            Dim n As Integer = CInt(Math.Max(0, Math.Min(length, s.Length - dataOffset)))
            s.CopyTo(CInt(dataOffset), buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return CDate(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return CDec(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return CDbl(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return CSng(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return DirectCast(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return CShort(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return CInt(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return CLng(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me, (m_Behavior And CommandBehavior.CloseConnection) <> 0)
        End Function

        ''' <summary>Column descriptions (name, type, base table and column, key and identity flags).</summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Dim t As New DataTable("SchemaTable")
            t.Columns.Add("ColumnName", GetType(String))
            t.Columns.Add("ColumnOrdinal", GetType(Integer))
            t.Columns.Add("ColumnSize", GetType(Integer))
            t.Columns.Add("NumericPrecision", GetType(Short))
            t.Columns.Add("NumericScale", GetType(Short))
            t.Columns.Add("DataType", GetType(Type))
            t.Columns.Add("ProviderType", GetType(Integer))
            t.Columns.Add("IsLong", GetType(Boolean))
            t.Columns.Add("AllowDBNull", GetType(Boolean))
            t.Columns.Add("IsReadOnly", GetType(Boolean))
            t.Columns.Add("IsRowVersion", GetType(Boolean))
            t.Columns.Add("IsUnique", GetType(Boolean))
            t.Columns.Add("IsKey", GetType(Boolean))
            t.Columns.Add("IsAutoIncrement", GetType(Boolean))
            t.Columns.Add("BaseSchemaName", GetType(String))
            t.Columns.Add("BaseCatalogName", GetType(String))
            t.Columns.Add("BaseTableName", GetType(String))
            t.Columns.Add("BaseColumnName", GetType(String))
            t.Columns.Add("DataTypeName", GetType(String))
            For i As Integer = 0 To FieldCount - 1
                Dim src As SqlCeTranslator.SourceColumn = Nothing
                If m_Sources IsNot Nothing AndAlso i < m_Sources.Count Then src = m_Sources(i)
                Dim r As DataRow = t.NewRow()
                r("ColumnName") = m_Names(i)
                r("ColumnOrdinal") = i
                r("ColumnSize") = SqlCeTypes.SizeOf(m_Types(i), If(src Is Nothing, -1, src.Size))
                r("DataType") = GetFieldType(i)
                r("ProviderType") = CInt(SqlCeTypes.SqlDbTypeOfCe(m_Types(i)))
                r("IsLong") = (m_Types(i) = "image" OrElse m_Types(i) = "ntext")
                r("AllowDBNull") = src Is Nothing OrElse Not src.NotNull
                r("IsReadOnly") = src Is Nothing OrElse src.IsIdentity
                ' IsRowVersion is a fixed False here for every column, while SQL CE reports True
                ' for a rowversion column.
                r("IsRowVersion") = False
                r("IsUnique") = src IsNot Nothing AndAlso src.IsKey
                r("IsKey") = src IsNot Nothing AndAlso src.IsKey
                r("IsAutoIncrement") = src IsNot Nothing AndAlso src.IsIdentity
                If src IsNot Nothing Then
                    r("BaseTableName") = src.Table
                    r("BaseColumnName") = src.Name
                Else
                    r("BaseColumnName") = m_Names(i)
                End If
                r("DataTypeName") = m_Types(i)
                t.Rows.Add(r)
            Next
            Return t
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
