Imports System.Linq

' Deslocações (F_Desloc) e as suas despesas (F_Despesas): uma viagem e uma despesa guardadas pelos
' ecrãs, e as regras em que assentam
Public Class DeslocTests

    Private Shared ReadOnly Fiat As New Guid("2C0F7E51-8A3B-4D6E-9F10-112233445566")
    Private Shared ReadOnly Opel As New Guid("5D1A8B62-9C4E-4F7A-8B21-223344556677")
    Private Shared ReadOnly Braga As New Guid("6E2B9C73-AD5F-4A8B-9C32-334455667788")

    ' Base nova com dois veículos (na combo, por marca: 0 Fiat, 1 Opel a 12000 km) e uma viagem do
    ' Fiat entre anteontem e ontem; o ecrã aberto como o menu o abre
    Private Function Abrir() As F_Desloc
        NovoArranque()
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Km, ve_Miles, ve_Combust, ve_KmIni, ve_MiIni) " &
                 "VALUES (?, 'Fiat', 'Punto', 'BB-22-22', 50300, 31261, ?, 0, 0)", Fiat, New Guid("440B3620-D04E-40B0-BCF9-AF2DC6420D7D"))
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Km, ve_Miles, ve_Combust, ve_KmIni, ve_MiIni) " &
                 "VALUES (?, 'Opel', 'Corsa', 'AA-11-11', 12000, 7458, ?, 0, 0)", Opel, New Guid("B6A1D28D-155D-41DB-9FB6-83496F0CBDBA"))
        Executar("INSERT INTO Deslocacoes (de_Cod, de_Veiculo, de_Viagem, de_DataIni, de_DataFim, de_HorasIni, de_HorasFim, de_HoraIni, de_MinIni, " &
                 "de_HoraFim, de_MinFim, de_KmIni, de_MilesIni, de_KmFim, de_MilesFim, de_Servico, de_Obs) " &
                 "VALUES (?, ?, 'Braga visit', ?, ?, '14:0', '18:10', 14, 0, 18, 10, 50000, 31075, 50300, 31261, 0, '')",
                 Braga, Fiat, Today.AddDays(-2), Today.AddDays(-1))
        Dim Desloc As New F_Desloc
        Assert.True(Desloc.Iniform())
        Desloc.Show()
        IniciarVigia()
        Return Desloc
    End Function

    ' Enche o registo novo que o ecrã tem aberto
    Private Sub Preencher(ByVal Desloc As F_Desloc, ByVal Viagem As String, ByVal Dia As Date, ByVal HoraIni As Integer, ByVal MinIni As Integer,
                          ByVal KmIni As Integer, ByVal HoraFim As Integer, ByVal MinFim As Integer, ByVal KmFim As Integer)
        Desloc.txb_Viagem.Text = Viagem
        CType(Campo(Desloc, "_dtp_DataIni"), DateTimePicker).Value = Dia
        CType(Campo(Desloc, "_dtp_DataFim"), DateTimePicker).Value = Dia
        Desloc.UpDown_HoraIni.Value = HoraIni
        Desloc.UpDown_MinIni.Value = MinIni
        Desloc.UpDown_HoraFim.Value = HoraFim
        Desloc.UpDown_MinFim.Value = MinFim
        Desloc.txb_IniKm.Text = KmIni.ToString
        Desloc.txb_FimKm.Text = KmFim.ToString
    End Sub

    <Fact>
    Public Sub ViagemGuardadaComHorasEAsDuasUnidadesEEncontradaPeloNome()
        Dim Desloc As F_Desloc = Abrir()
        Desloc.cmb_Veiculo.SelectedIndex = 0 ' o Fiat tem viagens: abre a pesquisa
        Responder(MsgBoxResult.Yes) ' o Opel ainda não tem: "acrescentar uma?"
        Desloc.cmb_Veiculo.SelectedIndex = 1
        Assert.True(Desloc.UpDown_HoraIni.Enabled) ' a viagem nova já não está em modo de pesquisa
        Preencher(Desloc, "Porto run", Today.AddDays(-1), 8, 0, 12000, 12, 15, 12100)
        BotaoBarra(Desloc.ToolBar1, 9) ' Gravar
        BotaoBarra(Desloc.ToolBar1, 8) ' Novo
        Preencher(Desloc, "Lisbon trip", Today, 9, 5, 12100, 20, 30, 12250)
        Desloc.txb_Notas.Text = "Meeting"
        BotaoBarra(Desloc.ToolBar1, 9)

        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM Deslocacoes WHERE de_Veiculo=? AND de_Viagem='Lisbon trip' AND de_Obs='Meeting' AND ins=1 " &
                                     "AND de_HoraIni=9 AND de_MinIni=5 AND de_HoraFim=20 AND de_MinFim=30 AND de_KmIni=12100 AND de_MilesIni=? " &
                                     "AND de_KmFim=12250 AND de_MilesFim=?", Opel, CInt(Conversoes(1, 12100)), CInt(Conversoes(1, 12250)))))
        Assert.Equal(12250, CInt(Escalar("SELECT ve_Km FROM Veiculos WHERE ve_Cod=?", Opel)))
        Assert.Equal(CInt(Conversoes(1, 12250)), CInt(Escalar("SELECT ve_Miles FROM Veiculos WHERE ve_Cod=?", Opel)))
        ' O ecrã mostra a viagem guardada, a mais recente das duas
        Assert.Equal("Lisbon trip", Desloc.txb_Viagem.Text)
        Assert.Equal("1/2", Desloc.lbl_TotalReg.Text)

        ' A grelha mostra a data em dd/mm/aa e a hora de partida em hh:mm:ss
        Chamar(Desloc, "pic_Grelha_Click", Nothing, Nothing)
        Dim Grelha As DataTable = CType(Campo(Desloc, "Dt_Grid"), DataTable)
        Assert.Equal(New Object() {Format(Today, "dd/MM/yy"), "Lisbon trip", 12250, "09:05:00", "Meeting"}, Grelha.Rows(0).ItemArray)
        Chamar(Desloc, "pic_Form_Click", Nothing, Nothing)

        ' Pesquisa sem critérios: as viagens do veículo escolhido; depois pelo nome (sem datas)
        BotaoBarra(Desloc.ToolBar1, 5) ' Pesquisar
        BotaoBarra(Desloc.ToolBar1, 6) ' Ok
        Assert.Equal("Lisbon trip", Desloc.txb_Viagem.Text)
        Assert.Equal("1/2", Desloc.lbl_TotalReg.Text)
        BotaoBarra(Desloc.ToolBar1, 5)
        Desloc.txb_Viagem.Text = "Porto"
        BotaoBarra(Desloc.ToolBar1, 6)
        Assert.Equal("Porto run", Desloc.txb_Viagem.Text)
        Assert.Equal("1/1", Desloc.lbl_TotalReg.Text)

        ' De volta ao Fiat, sem pesquisar: a grelha tem as viagens dele, não as do filtro anterior
        Desloc.cmb_Veiculo.SelectedIndex = 0
        BotaoBarra(Desloc.ToolBar1, 7) ' Cancelar a pesquisa
        Chamar(Desloc, "pic_Grelha_Click", Nothing, Nothing)
        Assert.Equal("Braga visit", Grelha.Rows.Cast(Of DataRow)().Single()(1))
        Desloc.Close()
    End Sub

    <Fact>
    Public Sub ViagemComLeiturasOuHorasTrocadasOuSemNomeNaoEGuardada()
        Dim Desloc As F_Desloc = Abrir()
        Responder(MsgBoxResult.Yes)
        Desloc.cmb_Veiculo.SelectedIndex = 1
        ' nome, km de partida e de chegada, hora de partida e de chegada, e a recusa
        For Each Caso As Object() In New Object()() {
                New Object() {"Lisbon trip", 12000, 11900, 10, 11, Desloc.LoadResLocal.GetString("en_OdomDif")},
                New Object() {"Lisbon trip", 12000, 12100, 10, 9, LoadResGlobal.GetString("en_DtDesloc")},
                New Object() {"", 12000, 12100, 10, 11, LoadResGlobal.GetString("en_Obrig") & vbCrLf & LoadResGlobal.GetString("en_Viagem")}}
            Preencher(Desloc, Caso(0), Today, Caso(3), 0, Caso(1), Caso(4), 0, Caso(2))
            Mensagens.Clear()
            BotaoBarra(Desloc.ToolBar1, 9)
            Assert.Equal(New String() {Caso(5)}, Mensagens.ToArray())
        Next
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Deslocacoes WHERE de_Veiculo=?", Opel)))
        Assert.Equal(12000, CInt(Escalar("SELECT ve_Km FROM Veiculos WHERE ve_Cod=?", Opel)))
        Responder(MsgBoxResult.No) ' ao fechar, "guardar?": não
        Desloc.Close()
        Assert.Contains(LoadResGlobal.GetString("en_SavRegTest"), Mensagens)
        Assert.True(Desloc.IsDisposed)
    End Sub

    <Fact>
    Public Sub ViagemDeHojeNavegadaPesquisadaEditadaEApagadaNaGrelha()
        Dim Desloc As F_Desloc = Abrir()
        Desloc.cmb_Veiculo.SelectedIndex = 0
        BotaoBarra(Desloc.ToolBar1, 6) ' Ok: a viagem a Braga, 300 km
        BotaoBarra(Desloc.ToolBar1, 8)
        Preencher(Desloc, "Porto run", Now.Date.AddHours(10), 8, 0, 50300, 9, 0, 50300) ' hoje, com a hora no calendário
        Mensagens.Clear()
        BotaoBarra(Desloc.ToolBar1, 9)
        Assert.Empty(Mensagens)
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM Deslocacoes WHERE de_Viagem='Porto run' AND de_DataIni=?", Today)))

        ' A distância segue o registo mostrado, também quando as leituras são iguais
        BotaoBarra(Desloc.ToolBar1, 2) ' Seguinte: Braga
        Assert.Equal("300", Desloc.txb_TotalKm.Text)
        BotaoBarra(Desloc.ToolBar1, 1) ' Anterior: Porto
        Assert.Equal("0", Desloc.txb_TotalKm.Text)

        ' Pesquisa sem critérios a partir do segundo: mostra o primeiro, o que se grava
        BotaoBarra(Desloc.ToolBar1, 2)
        BotaoBarra(Desloc.ToolBar1, 5)
        BotaoBarra(Desloc.ToolBar1, 6)
        Assert.Equal("Porto run", Desloc.txb_Viagem.Text)
        Assert.Equal("1/2", Desloc.lbl_TotalReg.Text)

        ' Com a data mudada para antes de Braga, o ecrã mostra a viagem gravada no seu novo lugar
        CType(Campo(Desloc, "_dtp_DataIni"), DateTimePicker).Value = Today.AddDays(-3)
        CType(Campo(Desloc, "_dtp_DataFim"), DateTimePicker).Value = Today.AddDays(-3)
        BotaoBarra(Desloc.ToolBar1, 9)
        Assert.Equal("Porto run", Desloc.txb_Viagem.Text)
        Assert.Equal("2/2", Desloc.lbl_TotalReg.Text)

        ' Na grelha, a linha escolhida é a que se apaga
        BotaoBarra(Desloc.ToolBar1, 0) ' Primeiro: Braga
        Chamar(Desloc, "pic_Grelha_Click", Nothing, Nothing)
        Desloc.dGrid.CurrentRowIndex = 1
        Responder(MsgBoxResult.Yes)
        BotaoBarra(Desloc.ToolBar1, 10)
        Assert.Equal("Porto run", Escalar("SELECT de_Viagem FROM Deslocacoes WHERE del=1"))
        Chamar(Desloc, "pic_Form_Click", Nothing, Nothing)

        ' Nas caixas de texto cheias, o retrocesso passa
        For Each Caixa As Object() In New Object()() {New Object() {Desloc.txb_Viagem, "txbMax100_KeyPress", 100},
                                                      New Object() {Desloc.txb_Notas, "txbMax255_KeyPress", 255}}
            CType(Caixa(0), TextBox).Text = New String("x"c, Caixa(2))
            Dim Tecla As New KeyPressEventArgs(ChrW(8))
            Chamar(Desloc, Caixa(1), Caixa(0), Tecla)
            Assert.False(Tecla.Handled)
        Next

        ' Uma viagem nova abaixo do odómetro do veículo, recusada na pergunta: o ecrã fica aberto
        BotaoBarra(Desloc.ToolBar1, 8)
        Preencher(Desloc, "Short hop", Today, 10, 0, 50000, 11, 0, 50100)
        Responder(MsgBoxResult.Yes, MsgBoxResult.No)
        Desloc.Close()
        Assert.False(Desloc.IsDisposed)
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Deslocacoes WHERE de_Viagem='Short hop'")))
        Responder(MsgBoxResult.No)
        Desloc.Close()
    End Sub

    Private Viagens As F_Desloc ' o ecrã das deslocações por trás das despesas

    ' As despesas da viagem do Fiat, abertas pelo seu botão no ecrã das deslocações
    Private Function AbrirDespesas(Optional ByVal Partida As Integer = -2) As F_Despesas
        Viagens = Abrir()
        Executar("UPDATE Deslocacoes SET de_DataIni=?", Today.AddDays(Partida))
        Viagens.cmb_Veiculo.SelectedIndex = 0
        BotaoBarra(Viagens.ToolBar1, 6) ' Ok da pesquisa sem critérios
        Chamar(Viagens, "bt_Despesas_Click", Nothing, Nothing)
        Return Application.OpenForms.OfType(Of F_Despesas)().Last()
    End Function

    ' Enche o registo novo de despesa
    Private Sub Despesa(ByVal Despesas As F_Despesas, ByVal Tipo As Integer, ByVal Dia As Date, ByVal Valor As String, ByVal Descricao As String)
        Despesas.cmb_Tipo.SelectedIndex = Tipo
        CType(Campo(Despesas, "_dtp_Data"), DateTimePicker).Value = Dia
        Despesas.txb_Custo.Text = Valor
        Despesas.txb_Descricao.Text = Descricao
    End Sub

    <Fact>
    Public Sub DespesaGuardadaNaViagemEListadaNaSuaGrelha()
        Dim Despesas As F_Despesas = AbrirDespesas() ' sem despesas: abre um registo novo
        Despesa(Despesas, 0, Today.AddDays(-2), "12.5", "Motorway")
        BotaoBarra(Despesas.ToolBar1, 7) ' Gravar
        BotaoBarra(Despesas.ToolBar1, 6) ' Novo
        Despesa(Despesas, 1, Today.AddDays(-1), "3.2", "Garage")
        BotaoBarra(Despesas.ToolBar1, 7)

        Dim Sql As String = "SELECT {0} FROM Despesas WHERE desp_Desloc=? AND desp_Tipo=0 AND desp_Data=? AND desp_Descricao='Motorway' AND ins=1 AND del=0"
        Assert.Equal(1, CInt(Escalar(String.Format(Sql, "COUNT(1)"), Braga, Today.AddDays(-2))))
        Assert.Equal(12.5, CDbl(Escalar(String.Format(Sql, "desp_Valor"), Braga, Today.AddDays(-2))), 3)
        Assert.Equal("Garage", Despesas.txb_Descricao.Text) ' a despesa guardada, a mais recente
        Assert.Equal("1/2", Despesas.lbl_TotalReg.Text)

        ' Na grelha, a linha escolhida é a que se apaga
        Chamar(Despesas, "pic_Grelha_Click", Nothing, Nothing)
        Dim Grelha As DataTable = CType(Campo(Despesas, "Dt_Grid"), DataTable)
        Assert.Equal(New Object() {Format(Today.AddDays(-1), "dd/MM/yy"), "Parking", "Garage"}, Grelha.Rows(0).ItemArray.Take(3))
        Assert.Equal(3.2, CDbl(Grelha.Rows(0)(3)), 3)
        Assert.Equal("Tolls", Grelha.Rows(1)(1))
        Despesas.dGrid.CurrentRowIndex = 1
        Responder(MsgBoxResult.Yes)
        BotaoBarra(Despesas.ToolBar1, 8) ' Apagar
        Assert.Equal("Motorway", Escalar("SELECT desp_Descricao FROM Despesas WHERE del=1"))
        Assert.Equal(1, Grelha.Rows.Count)
        Despesas.Close()
        Viagens.Close()
    End Sub

    <Fact>
    Public Sub DespesaNavegadaSemEdicaoEEditadaMostradaNoSeuLugar()
        Dim Despesas As F_Despesas = AbrirDespesas(-4)
        Despesa(Despesas, 0, Today.AddDays(-3), "12.5", "Motorway")
        BotaoBarra(Despesas.ToolBar1, 7)
        BotaoBarra(Despesas.ToolBar1, 6)
        Despesa(Despesas, 1, Today.AddDays(-2), "3.2", "Garage")
        BotaoBarra(Despesas.ToolBar1, 7)
        BotaoBarra(Despesas.ToolBar1, 2) ' Seguinte: outra data, e nada editado
        Assert.Equal("Motorway", Despesas.txb_Descricao.Text)
        Assert.True(Despesas.ToolBar1.Buttons(6).Visible) ' Novo
        Assert.False(Despesas.ToolBar1.Buttons(7).Visible) ' Gravar

        CType(Campo(Despesas, "_dtp_Data"), DateTimePicker).Value = Today.AddDays(-1)
        BotaoBarra(Despesas.ToolBar1, 7)
        Assert.Equal("Motorway", Despesas.txb_Descricao.Text)
        Assert.Equal("1/2", Despesas.lbl_TotalReg.Text)
        Despesas.Close()
        Viagens.Close()
    End Sub

    <Fact>
    Public Sub DespesaForaDasDatasDaViagemOuSemTipoEValorNaoEGuardada()
        Dim Despesas As F_Despesas = AbrirDespesas()
        For Each Dia As Date In New Date() {Today.AddDays(-3), Today}
            Despesa(Despesas, 0, Dia, "12.5", "Motorway")
            Mensagens.Clear()
            BotaoBarra(Despesas.ToolBar1, 7)
            Assert.Equal(New String() {Despesas.LoadResLocal.GetString("en_DataMal")}, Mensagens.ToArray())
        Next
        Despesas.cmb_Tipo.SelectedIndex = -1
        Despesas.txb_Custo.Text = ""
        Mensagens.Clear()
        BotaoBarra(Despesas.ToolBar1, 7)
        Assert.Equal(New String() {LoadResGlobal.GetString("en_Obrig") & vbCrLf & LoadResGeral.GetString("en_Tipo") & ", " & LoadResGeral.GetString("en_Valor")},
                     Mensagens.ToArray())
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Despesas")))
        Responder(MsgBoxResult.No) ' fechar sem guardar
        Despesas.Close()
        Viagens.Close()
    End Sub

End Class
