' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite, through Mono.Data.Sqlite.
' Written for this project (not the vendor's code): the .sdf file named in the connection string is an
' SQLite database; the SQL CE dialect the program sends is translated by SqlCeTranslator
' (SqlServerCeTranslate.vb) and values come back with the types SQL CE gives (SqlCeTypes).

Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    ''' <summary>Every error of the engine reaches the program as one of these.</summary>
    <Serializable()>
    Public Class SqlCeException
        Inherits Data.Common.DbException

        ''' <summary>
        ''' Only one native number is kept here, while the real SqlCeException also carries an
        ''' Errors collection of SqlCeError entries, which this class does not offer.
        ''' </summary>
        Private ReadOnly m_Native As Integer

        Public Sub New(ByVal message As String)
            Me.New(message, 0, Nothing)
        End Sub

        Public Sub New(ByVal message As String, ByVal nativeError As Integer, ByVal inner As Exception)
            MyBase.New(message, inner)
            m_Native = nativeError
            Me.Source = "SQL Server Compact ADO.NET Data Provider"
        End Sub

        Public ReadOnly Property NativeError() As Integer
            Get
                Return m_Native
            End Get
        End Property

        ''' <summary>Wraps any exception of the engine (SqliteException, format errors...).</summary>
        Public Shared Function From(ByVal ex As Exception) As SqlCeException
            If TypeOf ex Is SqlCeException Then Return DirectCast(ex, SqlCeException)
            Dim code As Integer = 25000
            Dim msg As String = ex.Message
            If TypeOf ex Is SqliteException Then
                ' The native number here is 25000 plus SQLite's error code, so it need not match
                ' the number the real engine gives for the same failure.
                code = 25000 + CInt(DirectCast(ex, SqliteException).ErrorCode)
                ' "SQLite error" + newline + the engine's own words: keep the words.
                Dim lines As String() = msg.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                If lines.Length > 1 Then msg = String.Join(" - ", lines, 1, lines.Length - 1)
            End If
            Return New SqlCeException(msg, code, ex)
        End Function
    End Class

    ''' <summary>Creates the empty database file.</summary>
    Public Class SqlCeEngine
        Implements IDisposable

        Public Property LocalConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            LocalConnectionString = connectionString
        End Sub

        Public Sub CreateDatabase()
            Dim path As String = SqlCeConnection.PathOf(LocalConnectionString)
            If path = "" Then Throw New SqlCeException("The data source is missing from the connection string.", 25000, Nothing)
            ' An existing file of length zero is taken over rather than refused, unlike the real
            ' CreateDatabase, which refuses any file already at the path.
            If IO.File.Exists(path) AndAlso New IO.FileInfo(path).Length > 0 Then
                Throw New SqlCeException("The database file already exists. [ " & path & " ]", 25114, Nothing)
            End If
            Try
                Dim cn As New SqliteConnection("Data Source=" & path & ";Version=3")
                cn.Open()
                Using cmd As SqliteCommand = cn.CreateCommand()
                    cmd.CommandText = "PRAGMA user_version = 1"
                    cmd.ExecuteNonQuery()
                End Using
                cn.Close()
                cn.Dispose()
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A connection to the .sdf (an SQLite file).</summary>
    Public Class SqlCeConnection
        Inherits DbConnection

        Private m_ConnStr As String = ""
        Private m_Sqlite As SqliteConnection
        Private m_State As ConnectionState = ConnectionState.Closed
        Friend CurrentTransaction As SqlCeTransaction
        Friend OpenReaders As New List(Of SqlCeDataReader)
        ''' <summary>Column types of the tables, kept while the schema does not change.</summary>
        Friend SchemaCache As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            m_ConnStr = If(connectionString, "")
        End Sub

        ''' <summary>The file named by "data source = ..." in a connection string.</summary>
        Public Shared Function PathOf(ByVal connectionString As String) As String
            ' Only the data source is read, so keys such as Password or Max Database Size are
            ' ignored here, while the real provider applies them.
            For Each part As String In If(connectionString, "").Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 Then
                    Dim key As String = part.Substring(0, eq).Trim().ToLowerInvariant().Replace(" ", "")
                    If key = "datasource" Then
                        Dim path As String = part.Substring(eq + 1).Trim().Trim(""""c, "'"c)
                        ' The code writes Windows paths; on this host the file is reached with "/".
                        If IO.Path.DirectorySeparatorChar = "/"c Then path = path.Replace("\"c, "/"c)
                        Return path
                    End If
                End If
            Next
            Return ""
        End Function

        Public Overrides Property ConnectionString As String
            Get
                Return m_ConnStr
            End Get
            Set(ByVal value As String)
                m_ConnStr = If(value, "")
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return PathOf(m_ConnStr)
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return PathOf(m_ConnStr)
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This is a fixed string here, while the real property reports the version of the
                ' engine in use.
                Return "3.5.8080.0"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return m_State
            End Get
        End Property

        ''' <summary>The SQLite connection underneath (open while State is Open).</summary>
        Friend ReadOnly Property SqliteConnection As SqliteConnection
            Get
                Return m_Sqlite
            End Get
        End Property

        Public Overrides Sub Open()
            If m_State = ConnectionState.Open Then
                Throw New InvalidOperationException("The connection is already open.")
            End If
            Dim path As String = PathOf(m_ConnStr)
            If path = "" Then Throw New SqlCeException("The data source is missing from the connection string.", 25000, Nothing)
            If Not IO.File.Exists(path) Then
                Throw New SqlCeException("The database file cannot be found. Check the path to the database. [ Data Source = " & path & " ]", 25046, Nothing)
            End If
            Try
                m_Sqlite = New SqliteConnection("Data Source=" & path & ";Version=3;Pooling=False")
                m_Sqlite.Open()
                Using cmd As SqliteCommand = m_Sqlite.CreateCommand()
                    ' SQL CE checks REFERENCES; the file is shared by several connections at once.
                    cmd.CommandText = "PRAGMA foreign_keys = ON; PRAGMA busy_timeout = 5000"
                    cmd.ExecuteNonQuery()
                End Using
                SchemaCache = Nothing
                m_State = ConnectionState.Open
            Catch ex As Exception
                m_Sqlite = Nothing
                Throw SqlCeException.From(ex)
            End Try
        End Sub

        Public Overrides Sub Close()
            If m_State = ConnectionState.Closed Then Return
            For Each r As SqlCeDataReader In OpenReaders.ToArray()
                r.Close(False)
            Next
            OpenReaders.Clear()
            If CurrentTransaction IsNot Nothing Then CurrentTransaction.Finish(False)
            Try
                m_Sqlite.Close()
                m_Sqlite.Dispose()
            Catch
            End Try
            m_Sqlite = Nothing
            m_State = ConnectionState.Closed
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As SqlCeTransaction
            Return DirectCast(BeginDbTransaction(IsolationLevel.ReadCommitted), SqlCeTransaction)
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            If m_State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
            If CurrentTransaction IsNot Nothing Then
                Throw New InvalidOperationException("SqlCeConnection does not support parallel transactions.")
            End If
            Try
                ' The isolation level is only stored and reported back by IsolationLevel, and the
                ' SQLite transaction is begun without it, whereas the real provider applies
                ' ReadCommitted, RepeatableRead or Serializable.
                CurrentTransaction = New SqlCeTransaction(Me, m_Sqlite.BeginTransaction(), isolationLevel)
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
            Return CurrentTransaction
        End Function

        Public Shadows Function CreateCommand() As SqlCeCommand
            Return New SqlCeCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A transaction on an SqlCeConnection; Connection is Nothing once it is finished.</summary>
    Public Class SqlCeTransaction
        Inherits DbTransaction

        Private m_Conn As SqlCeConnection
        Private m_Tr As SqliteTransaction
        Private ReadOnly m_Level As IsolationLevel

        Friend Sub New(ByVal conn As SqlCeConnection, ByVal tr As SqliteTransaction, ByVal level As IsolationLevel)
            m_Conn = conn
            m_Tr = tr
            m_Level = level
        End Sub

        Public Shadows ReadOnly Property Connection As SqlCeConnection
            Get
                Return m_Conn
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return m_Conn
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return m_Level
            End Get
        End Property

        Friend ReadOnly Property Inner As SqliteTransaction
            Get
                Return m_Tr
            End Get
        End Property

        Public Overrides Sub Commit()
            If m_Conn Is Nothing Then Throw New InvalidOperationException("This SqlCeTransaction has completed; it is no longer usable.")
            Finish(True)
        End Sub

        Public Overrides Sub Rollback()
            If m_Conn Is Nothing Then Throw New InvalidOperationException("This SqlCeTransaction has completed; it is no longer usable.")
            Finish(False)
        End Sub

        Friend Sub Finish(ByVal commit As Boolean)
            If m_Conn Is Nothing Then Return
            Dim conn As SqlCeConnection = m_Conn
            m_Conn = Nothing
            conn.CurrentTransaction = Nothing
            For Each r As SqlCeDataReader In conn.OpenReaders.ToArray()
                r.Close(False)
            Next
            Try
                If commit Then m_Tr.Commit() Else m_Tr.Rollback()
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            Finally
                m_Tr.Dispose()
            End Try
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_Conn IsNot Nothing Then
                Try
                    Finish(False)
                Catch
                End Try
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
