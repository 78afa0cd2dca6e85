' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: commands and parameters.
' Written for this project (not the vendor's code). The text is translated by SqlCeTranslator; "?"
' placeholders bind to the parameters in the order they were added, "@name" by name.

Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace System.Data.SqlServerCe

    Public Class SqlCeParameter
        Inherits DbParameter

        Private m_Name As String = ""
        Private m_Value As Object
        Private m_DbType As DbType = DbType.String
        Private m_SqlDbType As SqlDbType = SqlDbType.NVarChar
        Private m_TypeSet As Boolean
        Private m_SourceColumn As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            m_Name = If(name, "")
            m_Value = value
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As SqlDbType)
            m_Name = If(name, "")
            SqlDbType = dataType
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As SqlDbType, ByVal size As Integer)
            Me.New(name, dataType)
            Me.Size = size
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As SqlDbType, ByVal size As Integer, ByVal sourceColumn As String)
            Me.New(name, dataType, size)
            m_SourceColumn = If(sourceColumn, "")
        End Sub

        Public Property SqlDbType As SqlDbType
            Get
                Return m_SqlDbType
            End Get
            Set(ByVal value As SqlDbType)
                m_SqlDbType = value
                m_DbType = SqlCeTypes.DbTypeOf(value)
                m_TypeSet = True
            End Set
        End Property

        Public Overrides Property DbType As DbType
            Get
                Return m_DbType
            End Get
            Set(ByVal value As DbType)
                m_DbType = value
                m_SqlDbType = SqlCeTypes.SqlDbTypeOf(value)
                m_TypeSet = True
            End Set
        End Property

        ''' <summary>True when the type was given (SqlDbType or DbType), not inferred from the value.</summary>
        Friend ReadOnly Property TypeSet As Boolean
            Get
                Return m_TypeSet
            End Get
        End Property

        Public Overrides Sub ResetDbType()
            m_DbType = DbType.String
            m_SqlDbType = SqlDbType.NVarChar
            m_TypeSet = False
        End Sub

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean = True

        Public Overrides Property ParameterName As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = If(value, "")
            End Set
        End Property

        Public Overrides Property Size As Integer

        Public Overrides Property SourceColumn As String
            Get
                Return m_SourceColumn
            End Get
            Set(ByVal value As String)
                m_SourceColumn = If(value, "")
            End Set
        End Property

        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current

        Public Overrides Property Value As Object
            Get
                Return m_Value
            End Get
            Set(ByVal value As Object)
                m_Value = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_Name
        End Function
    End Class

    Public Class SqlCeParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly m_List As New List(Of SqlCeParameter)

        Public Overloads Function Add(ByVal parameter As SqlCeParameter) As SqlCeParameter
            If parameter Is Nothing Then Throw New ArgumentNullException("parameter")
            m_List.Add(parameter)
            Return parameter
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal value As Object) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, value))
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal type As SqlDbType) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, type))
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal type As SqlDbType, ByVal size As Integer) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, type, size))
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal type As SqlDbType, ByVal size As Integer, ByVal sourceColumn As String) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, type, size, sourceColumn))
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As SqlCeParameter
            Return Add(New SqlCeParameter(parameterName, value))
        End Function

        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            Add(DirectCast(value, SqlCeParameter))
            Return m_List.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each v As Object In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            m_List.Clear()
        End Sub

        Public Overloads Overrides Function Contains(ByVal value As Object) As Boolean
            Return m_List.Contains(TryCast(value, SqlCeParameter))
        End Function

        Public Overloads Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            DirectCast(m_List, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return m_List.GetEnumerator()
        End Function

        Protected Overloads Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return m_List(index)
        End Function

        Protected Overloads Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Dim i As Integer = IndexOf(parameterName)
            If i < 0 Then Throw New IndexOutOfRangeException("No parameter named " & parameterName)
            Return m_List(i)
        End Function

        Public Overloads Overrides Function IndexOf(ByVal value As Object) As Integer
            Return m_List.IndexOf(TryCast(value, SqlCeParameter))
        End Function

        ''' <summary>Finds a parameter by name, with or without its "@".</summary>
        Public Overloads Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Dim want As String = If(parameterName, "").TrimStart("@"c, ":"c)
            For i As Integer = 0 To m_List.Count - 1
                If String.Equals(m_List(i).ParameterName.TrimStart("@"c, ":"c), want, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            m_List.Insert(index, DirectCast(value, SqlCeParameter))
        End Sub

        Public Overrides ReadOnly Property IsFixedSize As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return m_List
            End Get
        End Property

        Public Overrides Sub Remove(ByVal value As Object)
            m_List.Remove(DirectCast(value, SqlCeParameter))
        End Sub

        Public Overloads Overrides Sub RemoveAt(ByVal index As Integer)
            m_List.RemoveAt(index)
        End Sub

        Public Overloads Overrides Sub RemoveAt(ByVal parameterName As String)
            Dim i As Integer = IndexOf(parameterName)
            If i >= 0 Then m_List.RemoveAt(i)
        End Sub

        Protected Overloads Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            m_List(index) = DirectCast(value, SqlCeParameter)
        End Sub

        Protected Overloads Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            Dim i As Integer = IndexOf(parameterName)
            If i < 0 Then Add(value) Else m_List(i) = DirectCast(value, SqlCeParameter)
        End Sub

        Default Public Overloads Property Item(ByVal index As Integer) As SqlCeParameter
            Get
                Return m_List(index)
            End Get
            Set(ByVal value As SqlCeParameter)
                m_List(index) = value
            End Set
        End Property

        Default Public Overloads Property Item(ByVal parameterName As String) As SqlCeParameter
            Get
                Return DirectCast(GetParameter(parameterName), SqlCeParameter)
            End Get
            Set(ByVal value As SqlCeParameter)
                SetParameter(parameterName, value)
            End Set
        End Property
    End Class

    Public Class SqlCeCommand
        Inherits DbCommand
        Implements ICloneable

        Private m_Text As String = ""
        Private m_Conn As SqlCeConnection
        Private m_Tr As SqlCeTransaction
        Private ReadOnly m_Params As New SqlCeParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String)
            m_Text = If(commandText, "")
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection)
            m_Text = If(commandText, "")
            m_Conn = connection
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As SqlCeConnection, ByVal transaction As SqlCeTransaction)
            Me.New(commandText, connection)
            m_Tr = transaction
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandTimeout As Integer
        ''' <summary>
        ''' Prepared translates CommandText as SQL without reading this, while the real SqlCeCommand
        ''' also accepts TableDirect to open a table by its name.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None

        Public Shadows Property Connection As SqlCeConnection
            Get
                Return m_Conn
            End Get
            Set(ByVal value As SqlCeConnection)
                m_Conn = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return m_Conn
            End Get
            Set(ByVal value As DbConnection)
                m_Conn = DirectCast(value, SqlCeConnection)
            End Set
        End Property

        Public Shadows Property Transaction As SqlCeTransaction
            Get
                Return m_Tr
            End Get
            Set(ByVal value As SqlCeTransaction)
                m_Tr = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return m_Tr
            End Get
            Set(ByVal value As DbTransaction)
                m_Tr = DirectCast(value, SqlCeTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As SqlCeParameterCollection
            Get
                Return m_Params
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return m_Params
            End Get
        End Property

        Public Shadows Function CreateParameter() As SqlCeParameter
            Return New SqlCeParameter()
        End Function

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New SqlCeParameter()
        End Function

        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' This does nothing here, while the real Prepare compiles the command on its open
        ''' connection; instead, each execution here translates the text anew through Prepared.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim c As New SqlCeCommand(m_Text, m_Conn, m_Tr)
            For Each p As SqlCeParameter In m_Params
                Dim q As New SqlCeParameter(p.ParameterName, p.Value)
                If p.TypeSet Then q.SqlDbType = p.SqlDbType
                q.Size = p.Size
                q.SourceColumn = p.SourceColumn
                q.SourceVersion = p.SourceVersion
                q.Direction = p.Direction
                c.Parameters.Add(q)
            Next
            Return c
        End Function

        ''' <summary>Checks the connection and translates the text into SQLite statements.</summary>
        Friend Function Prepared() As SqlCeBatch
            If m_Conn Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            If m_Conn.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is Closed.")
            End If
            If m_Text.Trim() = "" Then Throw New InvalidOperationException("ExecuteReader: CommandText property has not been initialized")
            Try
                Return New SqlCeBatch(Me, SqlCeTranslator.Translate(m_Text, m_Conn))
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim batch As SqlCeBatch = Prepared()
            Try
                Return batch.RunAll()
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using r As SqlCeDataReader = ExecuteReader()
                If r.FieldCount > 0 AndAlso r.Read() Then Return r.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As SqlCeDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As SqlCeDataReader
            Dim batch As SqlCeBatch = Prepared()
            Try
                Return New SqlCeDataReader(batch, behavior)
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

End Namespace
