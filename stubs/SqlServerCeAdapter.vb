' Stand-in for SQL Server Compact (System.Data.SqlServerCe) over SQLite: data adapter and command builder.
' Written for this project (not the vendor's code).

Imports System.Data.Common

Namespace System.Data.SqlServerCe

    Public Class SqlCeDataAdapter
        Inherits DbDataAdapter

        Friend Builder As SqlCeCommandBuilder

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As SqlCeCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As SqlCeConnection)
            Me.SelectCommand = New SqlCeCommand(selectCommandText, selectConnection)
        End Sub

        Public Shadows Property SelectCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.SelectCommand, SqlCeCommand)
            End Get
            Set(ByVal value As SqlCeCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.InsertCommand, SqlCeCommand)
            End Get
            Set(ByVal value As SqlCeCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand As SqlCeCommand
            Get
                Return DirectCast(MyBase.DeleteCommand, SqlCeCommand)
            End Get
            Set(ByVal value As SqlCeCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property

        ''' <summary>Where a command is missing and a builder is attached, the builder supplies it.</summary>
        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            If value.Command Is Nothing AndAlso Builder IsNot Nothing Then
                ' Only inserts and deletes get a built command here, so a modified row gets none,
                ' unlike the real SqlCeCommandBuilder, which also builds UPDATE commands.
                Select Case value.StatementType
                    Case StatementType.Insert : value.Command = Builder.GetInsertCommand()
                    Case StatementType.Delete : value.Command = Builder.GetDeleteCommand()
                End Select
                If value.Command IsNot Nothing Then
                    For Each p As SqlCeParameter In DirectCast(value.Command, SqlCeCommand).Parameters
                        Dim col As DataColumn = Nothing
                        If value.Row.Table.Columns.Contains(p.SourceColumn) Then col = value.Row.Table.Columns(p.SourceColumn)
                        If col IsNot Nothing Then
                            Dim version As DataRowVersion = p.SourceVersion
                            If value.Row.RowState = DataRowState.Deleted Then version = DataRowVersion.Original
                            If value.Row.HasVersion(version) Then p.Value = value.Row(col, version)
                        End If
                    Next
                End If
            End If
            MyBase.OnRowUpdating(value)
        End Sub
    End Class

    ''' <summary>Makes INSERT and DELETE commands for the adapter's SELECT on one table, in SQL CE's
    ''' form: INSERT INTO T (c1, c2) VALUES (?, ?), leaving out ROWGUIDCOL and IDENTITY columns.</summary>
    Public Class SqlCeCommandBuilder
        Inherits ComponentModel.Component

        Private m_Adapter As SqlCeDataAdapter
        Private m_Insert, m_Delete As SqlCeCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal adapter As SqlCeDataAdapter)
            DataAdapter = adapter
        End Sub

        Public Property DataAdapter As SqlCeDataAdapter
            Get
                Return m_Adapter
            End Get
            Set(ByVal value As SqlCeDataAdapter)
                If m_Adapter IsNot Nothing AndAlso m_Adapter.Builder Is Me Then m_Adapter.Builder = Nothing
                m_Adapter = value
                If value IsNot Nothing Then value.Builder = Me
                RefreshSchema()
            End Set
        End Property

        Public Sub RefreshSchema()
            m_Insert = Nothing
            m_Delete = Nothing
        End Sub

        Public Function GetInsertCommand() As SqlCeCommand
            If m_Insert Is Nothing Then m_Insert = Build(StatementType.Insert)
            Return m_Insert
        End Function

        Public Function GetDeleteCommand() As SqlCeCommand
            If m_Delete Is Nothing Then m_Delete = Build(StatementType.Delete)
            Return m_Delete
        End Function

        Private Function Build(ByVal kind As StatementType) As SqlCeCommand
            If m_Adapter Is Nothing OrElse m_Adapter.SelectCommand Is Nothing Then
                Throw New InvalidOperationException("The DataAdapter.SelectCommand property needs to be initialized.")
            End If
            Dim sel As SqlCeCommand = m_Adapter.SelectCommand
            Dim info As SqlCeTranslator.SelectSource
            Try
                info = SqlCeTranslator.DescribeSelect(sel.CommandText, sel.Connection)
            Catch ex As Exception
                Throw SqlCeException.From(ex)
            End Try
            Dim cmd As New SqlCeCommand("", sel.Connection, sel.Transaction)
            Dim n As Integer = 0
            Dim sb As New Text.StringBuilder()
            Select Case kind
                Case StatementType.Insert
                    Dim cols As New List(Of String)
                    For Each c As SqlCeTranslator.SourceColumn In info.Columns
                        If Not c.IsRowGuid AndAlso Not c.IsIdentity Then cols.Add(c.Name)
                    Next
                    sb.Append("INSERT INTO ").Append(info.Table).Append(" (").Append(String.Join(", ", cols.ToArray())).Append(") VALUES (")
                    For i As Integer = 0 To cols.Count - 1
                        If i > 0 Then sb.Append(", ")
                        sb.Append("?")
                    Next
                    sb.Append(")")
                    For Each c As SqlCeTranslator.SourceColumn In info.Columns
                        If Not c.IsRowGuid AndAlso Not c.IsIdentity Then AddParam(cmd, n, c, DataRowVersion.Current)
                    Next
                Case StatementType.Delete
                    Dim keys As List(Of SqlCeTranslator.SourceColumn) = KeysOf(info, "DeleteCommand")
                    sb.Append("DELETE FROM ").Append(info.Table)
                    AppendWhere(sb, cmd, n, keys)
            End Select
            cmd.CommandText = sb.ToString()
            Return cmd
        End Function

        Private Shared Function KeysOf(ByVal info As SqlCeTranslator.SelectSource, ByVal what As String) As List(Of SqlCeTranslator.SourceColumn)
            Dim keys As New List(Of SqlCeTranslator.SourceColumn)
            For Each c As SqlCeTranslator.SourceColumn In info.Columns
                If c.IsKey Then keys.Add(c)
            Next
            If keys.Count = 0 Then
                Throw New InvalidOperationException("Dynamic SQL generation for the " & what &
                    " is not supported against a SelectCommand that does not return any key column information.")
            End If
            Return keys
        End Function

        Private Shared Sub AppendWhere(ByVal sb As Text.StringBuilder, ByVal cmd As SqlCeCommand, ByRef n As Integer, ByVal keys As List(Of SqlCeTranslator.SourceColumn))
            sb.Append(" WHERE ")
            For i As Integer = 0 To keys.Count - 1
                If i > 0 Then sb.Append(" AND ")
                ' Rows are matched on key columns alone, whereas the real builder by default also
                ' compares the other columns' original values, so a row changed since it was read
                ' is deleted here instead of being reported as a concurrency violation.
                sb.Append("(").Append(keys(i).Name).Append(" = ?)")
                AddParam(cmd, n, keys(i), DataRowVersion.Original)
            Next
        End Sub

        Private Shared Sub AddParam(ByVal cmd As SqlCeCommand, ByRef n As Integer, ByVal c As SqlCeTranslator.SourceColumn, ByVal version As DataRowVersion)
            n += 1
            Dim p As New SqlCeParameter("p" & n.ToString(), SqlCeTypes.SqlDbTypeOfCe(c.CeType))
            p.SourceColumn = If(c.ResultName <> "", c.ResultName, c.Name)
            p.SourceVersion = version
            cmd.Parameters.Add(p)
        End Sub
    End Class

End Namespace
