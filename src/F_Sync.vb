Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe

''' <summary>
''' Janela que mostra o progresso ao enviar, receber, sincronizar ou apagar os registos do Pocket PC
''' (RenvotiaDBCE) e do PC (RenvotiaDB). Cada operação devolve True quando termina.
''' </summary>
Public Class F_Sync

    Public LoadResLocal As System.Resources.ResourceManager

    ' Tabelas com os dados do utilizador, os pais antes dos filhos; a chave de cada uma é a primeira coluna
    Private ReadOnly Tabelas() As String = {"Aux_TipInterv", "Aux_Combustivel", "Veiculos", "Abastecimentos", "Deslocacoes", "Despesas", "Revisoes", "RevTipInterv"}
    ' Pai, filha e a coluna da filha que o refere, os pais antes dos filhos: as linhas de um pai apagado vão com ele
    Private ReadOnly Filhas(,) As String = {{"Veiculos", "Abastecimentos", "ab_Veiculo"}, {"Veiculos", "Deslocacoes", "de_Veiculo"}, {"Deslocacoes", "Despesas", "desp_Desloc"}, {"Veiculos", "Revisoes", "re_Veiculo"}, {"Revisoes", "RevTipInterv", "rti_Revisao"}}

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_SyncRes", Me.GetType.Module.Assembly)
    End Sub

    Public Function Iniform() As Boolean
        FormIdiomas()
        PBar.Value = 0
        Return True
    End Function

#Region "Idiomas"
    Public Sub FormIdiomas()
        Me.Text = LoadResGeral.GetString(AppIdioma & "_Sincronizacao")
        lbl_Estado.Text = LoadResLocal.GetString(AppIdioma & "_Aguarde")
    End Sub
#End Region

#Region "Operações"
    ' Envia: as tabelas do PC ficam iguais às do Pocket PC
    Public Function Enviar() As Boolean
        Return Executar(0, LoadResLocal.GetString(AppIdioma & "_Enviar"))
    End Function

    ' Recebe: as tabelas do Pocket PC ficam iguais às do PC
    Public Function Receber() As Boolean
        Return Executar(1, LoadResLocal.GetString(AppIdioma & "_Receber"))
    End Function

    ' Sincroniza: os registos alterados de cada lado passam para o outro; num conflito ganha o lado de SyncOrder
    Public Function Sync() As Boolean
        Return Executar(2, LoadResLocal.GetString(AppIdioma & "_Sync"))
    End Function

    Public Function ClearPC() As Boolean
        Return Executar(3, LoadResLocal.GetString(AppIdioma & "_ApagarPC"))
    End Function

    Public Function ClearPocket() As Boolean
        Return Executar(4, LoadResLocal.GetString(AppIdioma & "_ApagarPPC"))
    End Function

    Private Function Executar(ByVal Operacao As Short, ByVal Texto As String) As Boolean
        Try
            M_FuncoesGerais.ShowWaitCursor(True)
            lbl_Estado.Text = Texto
            PBar.Value = 0
            PBar.Maximum = Tabelas.Length * IIf(Operacao > 2, 1, 2)
            Me.Refresh()
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            If Operacao <> 4 AndAlso RenvotiaDB.State = ConnectionState.Closed Then RenvotiaDB.Open()

            Select Case Operacao
                Case 0
                    Igualar(RenvotiaDBCE, RenvotiaDB)
                Case 1
                    Igualar(RenvotiaDB, RenvotiaDBCE)
                Case 2
                    Sincronizar()
                Case 3
                    Apagar(RenvotiaDB)
                    Return InfoDefaultPC()
                Case 4
                    Apagar(RenvotiaDBCE)
                    Return InfoDefault()
            End Select
            Return True
        Catch ex As SqlException
            M_FuncoesGerais.ShowWaitCursor(False)
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Erro") & vbNewLine & vbNewLine & ex.Number & " - " & ex.Message, MsgBoxStyle.Critical)
            Return False
        Catch ex As SqlCeException
            M_FuncoesGerais.ShowWaitCursor(False)
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Erro") & vbNewLine & vbNewLine & ex.NativeError & " - " & ex.Message, MsgBoxStyle.Critical)
            Return False
        Catch ex As Exception
            M_FuncoesGerais.ShowWaitCursor(False)
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Erro") & vbNewLine & vbNewLine & Err.Number & " - " & ex.Message, MsgBoxStyle.Critical)
            Return False
        Finally
            M_FuncoesGerais.ShowWaitCursor(False)
            RenvotiaDBCE.Close()
            If Not IsNothing(RenvotiaDB) Then RenvotiaDB.Close()
            ' Under Mono a form shown from a handler that has just shown a MessageBox may ignore
            ' Close(); disposing it takes the window away too.
            Me.Close()
            Me.Dispose()
        End Try
    End Function

    ' Destino fica igual a Origem: linhas gravadas pela chave, as que só o destino tem apagadas
    Private Sub Igualar(ByVal Origem As DbConnection, ByVal Destino As DbConnection)
        Dim Chaves As New Dictionary(Of String, List(Of String))
        Dim Colunas() As String = Nothing
        For Each Tabela As String In Tabelas
            Chaves(Tabela) = New List(Of String)
            For Each Linha As Object() In LerLinhas(Origem, Tabela, "", Colunas)
                Gravar(Destino, Tabela, Colunas, Linha)
                Chaves(Tabela).Add(Linha(0).ToString.ToUpper)
            Next
            Avancar()
        Next
        Marcar(Origem)
        Marcar(Destino)
        ' Os filhos antes dos pais
        For i As Integer = Tabelas.Length - 1 To 0 Step -1
            For Each Linha As Object() In LerLinhas(Destino, Tabelas(i), "", Colunas)
                If Not Chaves(Tabelas(i)).Contains(Linha(0).ToString.ToUpper) Then
                    Comando(Destino, "DELETE FROM " & Tabelas(i) & " WHERE " & Colunas(0) & " = @" & Colunas(0), Colunas(0), Linha(0))
                End If
            Next
            Concluir(Origem, Tabelas(i))
            Concluir(Destino, Tabelas(i))
            Avancar()
        Next
    End Sub

    Private Sub Sincronizar()
        Dim ColPPC() As String = Nothing, ColPC() As String = Nothing
        Const Alterados As String = " WHERE ins = 1 OR upd = 1 OR del = 1"
        For Each Tabela As String In Tabelas
            Dim LinhasPPC As List(Of Object()) = LerLinhas(RenvotiaDBCE, Tabela, Alterados, ColPPC)
            Dim LinhasPC As List(Of Object()) = LerLinhas(RenvotiaDB, Tabela, Alterados, ColPC)
            Dim ChavesPPC As New List(Of String), ChavesPC As New List(Of String)
            For Each Linha As Object() In LinhasPPC
                ChavesPPC.Add(Linha(0).ToString.ToUpper)
            Next
            For Each Linha As Object() In LinhasPC
                ChavesPC.Add(Linha(0).ToString.ToUpper)
            Next
            ' Alterada dos dois lados: fica a versão do lado que SyncOrder indica (0 Pocket PC, 1 PC)
            For Each Linha As Object() In LinhasPPC
                If SyncOrder = 0 OrElse Not ChavesPC.Contains(Linha(0).ToString.ToUpper) Then Gravar(RenvotiaDB, Tabela, ColPPC, Linha)
            Next
            For Each Linha As Object() In LinhasPC
                If SyncOrder = 1 OrElse Not ChavesPPC.Contains(Linha(0).ToString.ToUpper) Then Gravar(RenvotiaDBCE, Tabela, ColPC, Linha)
            Next
            Avancar()
        Next
        Marcar(RenvotiaDBCE)
        Marcar(RenvotiaDB)
        For i As Integer = Tabelas.Length - 1 To 0 Step -1
            Concluir(RenvotiaDBCE, Tabelas(i))
            Concluir(RenvotiaDB, Tabelas(i))
            Avancar()
        Next
    End Sub

    ' Esvazia as tabelas de um dos lados, antes de lhe repor as linhas por omissão
    Private Sub Apagar(ByVal Ligacao As DbConnection)
        For i As Integer = Tabelas.Length - 1 To 0 Step -1
            Comando(Ligacao, "DELETE FROM " & Tabelas(i))
            Avancar()
        Next
        Comando(Ligacao, "DELETE FROM Actualizacoes")
    End Sub

    ' Marca del=1 as linhas cujo pai está marcado, para que Concluir as apague antes dele
    Private Sub Marcar(ByVal Ligacao As DbConnection)
        For i As Integer = 0 To Filhas.GetUpperBound(0)
            For Each Linha As Object() In LerLinhas(Ligacao, Filhas(i, 0), " WHERE del = 1", Nothing)
                Comando(Ligacao, "UPDATE " & Filhas(i, 1) & " SET del = 1 WHERE " & Filhas(i, 2) & " = @" & Filhas(i, 2), Filhas(i, 2), Linha(0))
            Next
        Next
    End Sub

    ' Apaga de vez as linhas marcadas del=1 e limpa as marcas ins/upd
    Private Sub Concluir(ByVal Ligacao As DbConnection, ByVal Tabela As String)
        Comando(Ligacao, "DELETE FROM " & Tabela & " WHERE del = 1")
        Comando(Ligacao, "UPDATE " & Tabela & " SET ins = 0, upd = 0")
    End Sub

    ' Actualiza a linha pela chave (primeira coluna); se não existir, insere-a
    Private Sub Gravar(ByVal Ligacao As DbConnection, ByVal Tabela As String, ByVal Colunas() As String, ByVal Valores() As Object)
        Dim Cmd As DbCommand = Ligacao.CreateCommand()
        Dim Campos As New List(Of String)
        For i As Integer = 0 To Colunas.Length - 1
            Dim Param As DbParameter = Cmd.CreateParameter()
            Param.ParameterName = "@" & Colunas(i)
            Param.Value = Valores(i)
            Cmd.Parameters.Add(Param)
            If i > 0 Then Campos.Add(Colunas(i) & " = @" & Colunas(i))
        Next
        Cmd.CommandText = "UPDATE " & Tabela & " SET " & String.Join(", ", Campos.ToArray) & " WHERE " & Colunas(0) & " = @" & Colunas(0)
        If Cmd.ExecuteNonQuery() = 0 Then
            Cmd.CommandText = "INSERT INTO " & Tabela & " (" & String.Join(", ", Colunas) & ") VALUES (@" & String.Join(", @", Colunas) & ")"
            Cmd.ExecuteNonQuery()
        End If
    End Sub

    ' Lê as linhas (SELECT *) e os nomes das colunas de uma tabela
    Private Function LerLinhas(ByVal Ligacao As DbConnection, ByVal Tabela As String, ByVal Filtro As String, ByRef Colunas() As String) As List(Of Object())
        Dim Linhas As New List(Of Object())
        Dim Cmd As DbCommand = Ligacao.CreateCommand()
        Cmd.CommandText = "SELECT * FROM " & Tabela & Filtro
        Dim Rdr As DbDataReader = Cmd.ExecuteReader()
        Try
            ReDim Colunas(Rdr.FieldCount - 1)
            For i As Integer = 0 To Rdr.FieldCount - 1
                Colunas(i) = Rdr.GetName(i)
            Next
            While Rdr.Read()
                Dim Valores(Rdr.FieldCount - 1) As Object
                Rdr.GetValues(Valores)
                Linhas.Add(Valores)
            End While
        Finally
            Rdr.Close()
        End Try
        Return Linhas
    End Function

    Private Sub Comando(ByVal Ligacao As DbConnection, ByVal Sql As String, Optional ByVal Parametro As String = "", Optional ByVal Valor As Object = Nothing)
        Dim Cmd As DbCommand = Ligacao.CreateCommand()
        Cmd.CommandText = Sql
        If Parametro <> "" Then
            Dim Param As DbParameter = Cmd.CreateParameter()
            Param.ParameterName = "@" & Parametro
            Param.Value = Valor
            Cmd.Parameters.Add(Param)
        End If
        Cmd.ExecuteNonQuery()
    End Sub

    Private Sub Avancar()
        If PBar.Value < PBar.Maximum Then PBar.Value += 1
        Application.DoEvents()
    End Sub
#End Region

End Class
