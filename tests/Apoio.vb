Imports System.IO
Imports System.Reflection

' Apoio aos testes: arranque num estado novo, respostas às caixas de mensagem e acesso aos
' membros privados dos ecrãs. Os testes correm um a um (xunit.runner.json) num ecrã Xvfb.
Public Module Apoio

    Public Mensagens As New List(Of String)
    Private Respostas As New Queue(Of MsgBoxResult)
    Private WithEvents Vigia As Timer
    Private Respondidas As New HashSet(Of Form)

    ' Estado de uma instalação nova: sem base de dados nem registo, depois o arranque do programa
    Public Sub NovoArranque(Optional ByVal Idioma As String = "en")
        RenvotiaDBCE.Close()
        For Each Ficheiro As String In New String() {"Q_KILOMETER_BDSQLCE.sdf", "registry.txt"}
            If File.Exists(GetAppPath() & Ficheiro) Then File.Delete(GetAppPath() & Ficheiro)
        Next
        AppIdioma = Idioma
        Mensagens.Clear()
        Respostas.Clear()
        Assert.True(M_Principal.Main())
        Executar("UPDATE App_Config SET AppCon_Idioma = ?", Idioma)
        AppIdioma = Idioma
    End Sub

    ' Executa SQL na base de dados do Pocket PC e devolve o primeiro valor
    Public Function Escalar(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
        Dim Cmd As New SqlCeCommand(Sql, RenvotiaDBCE)
        For i As Integer = 0 To Valores.Length - 1
            Cmd.Parameters.Add(New SqlCeParameter("@p" & i, Valores(i)))
        Next
        Try
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            Return Cmd.ExecuteScalar()
        Finally
            RenvotiaDBCE.Close()
        End Try
    End Function

    Public Sub Executar(ByVal Sql As String, ByVal ParamArray Valores() As Object)
        Escalar(Sql, Valores)
    End Sub

    ' As próximas caixas de mensagem são respondidas por esta ordem; as outras com o botão por omissão
    Public Sub Responder(ByVal ParamArray Resposta() As MsgBoxResult)
        For Each r As MsgBoxResult In Resposta
            Respostas.Enqueue(r)
        Next
        IniciarVigia()
    End Sub

    Public Sub IniciarVigia()
        If Vigia Is Nothing Then
            Vigia = New Timer
            Vigia.Interval = 50
            Vigia.Enabled = True
        End If
    End Sub

    Private Sub Vigia_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Vigia.Tick
        For Each Janela As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If Janela.GetType.Name = "MessageBoxForm" AndAlso Janela.Visible AndAlso Not Respondidas.Contains(Janela) Then
                Respondidas.Add(Janela)
                Mensagens.Add(CStr(Janela.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Janela)))
                Dim Desejado As String = ""
                If Respostas.Count > 0 Then Desejado = Respostas.Dequeue().ToString
                For Each Botao As Control In Janela.Controls
                    If TypeOf Botao Is Button AndAlso (Desejado = "" OrElse Botao.Text.Replace("&", "") = Desejado) Then
                        CType(Botao, Button).PerformClick()
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ' Chama um método não público de um objecto (um ecrã)
    Public Function Chamar(ByVal Objecto As Object, ByVal Nome As String, ByVal ParamArray Args() As Object) As Object
        Dim Metodo As MethodInfo = Objecto.GetType.GetMethod(Nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
        Return Metodo.Invoke(Objecto, Args)
    End Function

    ' Lê ou escreve um campo não público de um objecto
    Public Function Campo(ByVal Objecto As Object, ByVal Nome As String) As Object
        Return Objecto.GetType.GetField(Nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(Objecto)
    End Function

    ' Carrega no botão da barra de ferramentas com este índice, como o utilizador
    Public Sub BotaoBarra(ByVal Barra As ToolBar, ByVal Indice As Integer)
        Dim Metodo As MethodInfo = GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Metodo.Invoke(Barra, New Object() {New ToolBarButtonClickEventArgs(Barra.Buttons(Indice))})
    End Sub

End Module
