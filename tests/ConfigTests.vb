' Configurações (F_Config): unidades, preços e tipos de intervenção, e as regras em que assentam
Public Class ConfigTests

    ' O ecrã aberto pelo menu (Diversos > Configurações)
    Private Function Abrir() As F_Config
        ' The timer starts after mnu_Config_Click returns, so the click opens the screen without
        ' waiting for it to close; the newest F_Config in OpenForms is the one it opened.
        Dim Menu As New F_Menu
        Chamar(Menu, "mnu_Config_Click", Nothing, Nothing)
        IniciarVigia() ' as perguntas são respondidas com o primeiro botão (Sim, Ok)
        Return Application.OpenForms.OfType(Of F_Config)().Last()
    End Function

    ''' <summary>
    ''' Looks up the fuel row whose AuxComb_Res equals the enum value cast to Short, and returns one
    ''' price column from it as a Single.
    ''' </summary>
    Private Function Preco(ByVal Coluna As String, ByVal Combustivel As Aux_Combustiveis) As Single
        Return CSng(Escalar("SELECT " & Coluna & " FROM Aux_Combustivel WHERE AuxComb_Res = ?", CShort(Combustivel)))
    End Function

    <Fact>
    Public Sub UnidadesEPrecoGuardadosAoFecharSaoOsQueVerConfigLe()
        NovoArranque()
        Dim Config As F_Config = Abrir()
        ' The units change to miles and gallons, but the price is typed per litre because the
        ' screen has not yet shown it in the new unit; DecSep makes "1.5" parse under the current
        ' culture.
        Config.rb_Milhas.PerformClick()
        Config.rb_Galoes.PerformClick()
        Config.txb_95.Text = "1.5".Replace(".", DecSep) ' preço por litro, a unidade em que o ecrã abriu
        ' The save question takes its default Yes, so the only message collected is en_SavRegTest
        ' and the form ends disposed.
        Config.Close() ' Gravar alterações? Sim

        Assert.Equal(New String() {LoadResGlobal.GetString("en_SavRegTest")}, Mensagens.ToArray)
        Assert.True(Config.IsDisposed)
        ' Both flags are set to True first, so the False values afterwards can only come from
        ' VerConfig reading the saved units.
        App_Km = True : App_Ltr = True
        Assert.True(VerConfig())
        Assert.False(App_Km)
        Assert.False(App_Ltr)
        Assert.Equal(1.5!, Preco("AuxComb_CustoL", Aux_Combustiveis.c95))
        ' The gallon price must equal Conversoes(4, 1.5); it is compared to five decimals because
        ' it is stored as a Single.
        Assert.Equal(CDbl(Conversoes(4, 1.5)), CDbl(Preco("AuxComb_CustoG", Aux_Combustiveis.c95)), 5)
    End Sub

    <Fact>
    Public Sub PrecoEmFaltaAvisaENaoGuardaNada()
        NovoArranque()
        Dim Config As F_Config = Abrir()
        Config.rb_Milhas.PerformClick()
        ' An empty Super price makes the Yes at closing raise the missing-field warning and cancel
        ' the close; the price stays at 0.99, and no App_Config row is marked upd or holds
        ' AppCon_KmMil = 0.
        Config.txb_Super.Text = ""
        Config.Close() ' Sim, e o aviso do preço em falta

        Assert.Contains(LoadResGlobal.GetString("en_Obrig") & " " & LoadResGlobal.GetString("en_Super"), Mensagens)
        Assert.False(Config.IsDisposed) ' o fecho é cancelado
        Assert.Equal(0.99!, Preco("AuxComb_CustoL", Aux_Combustiveis.Super))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM App_Config WHERE upd = 1 OR AppCon_KmMil = 0")))
        Config.Dispose()
    End Sub

    <Fact>
    Public Sub UnidadeGuardadaAoMudarDeSeparadorMostraOsPrecosNela()
        NovoArranque()
        Dim Config As F_Config = Abrir()
        Config.rb_Galoes.PerformClick()
        ' Moving to the second tab raises the save question; with Yes the gallon unit is stored
        ' (App_Ltr False), and the prices are shown per gallon: 0.94 x 4.546 = 4.273, shown as
        ' "4.27".
        Config.Tabs.SelectedIndex = 1 ' Gravar alterações? Sim

        Assert.False(App_Ltr)
        Assert.Equal("4.27", Config.txb_95.Text.Replace(DecSep, ".")) ' 0,94 por litro x 4,546
        Assert.Equal(Config.LoadResLocal.GetString("en_CustoG"), Config.lbl_PrecoL.Text)
        Config.Close()
    End Sub

    <Fact>
    Public Sub TiposDeIntervencaoAcrescentadosERenomeadosPelaBarra()
        NovoArranque()
        Dim Config As F_Config = Abrir()
        Config.Tabs.SelectedIndex = 1

        ' On this toolbar, button 0 is New, 1 is Save and 2 is Delete.
        BotaoBarra(Config.ToolBar1, 0) ' Novo
        Config.txb_Interv.Text = "Travões"
        BotaoBarra(Config.ToolBar1, 1) ' Gravar
        Assert.Equal(New String() {"Travões"}, Config.lst_Intervencao.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray)
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM Aux_TipInterv WHERE AuxTI_Desc = 'Travões' AND ins = 1 AND del = 0")))

        ' Saving with an existing item selected renames that row instead of adding one, marks it
        ' upd = 1 and shows no message.
        Config.lst_Intervencao.SelectedIndex = 0
        Config.txb_Interv.Text = "Pastilhas"
        BotaoBarra(Config.ToolBar1, 1)
        Assert.Equal("Pastilhas", Escalar("SELECT AuxTI_Desc FROM Aux_TipInterv WHERE upd = 1"))
        Assert.Empty(Mensagens)
        Config.Close()
    End Sub

    <Fact>
    Public Sub TipoDeIntervencaoNumaRevisaoNaoApagadaNaoSeApaga()
        NovoArranque()
        Dim Revisao As Guid = Guid.NewGuid, Veiculo As Guid = Guid.NewGuid
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Combust, ve_KmIni, ve_MiIni) VALUES (?, 'Seat', 'Ibiza', '11-AA-22', ?, 0, 0)",
                 Veiculo, New Guid("440B3620-D04E-40B0-BCF9-AF2DC6420D7D"))
        Executar("INSERT INTO Revisoes (re_Cod, re_Veiculo, re_Data, re_Km, re_Miles) VALUES (?, ?, ?, 1000, 621)", Revisao, Veiculo, Today)
        For Each Tipo As String In New String() {"A usado", "B apagado"} ' B só numa linha de RevTipInterv apagada
            Dim Cod As Guid = Guid.NewGuid
            Executar("INSERT INTO Aux_TipInterv (AuxTI_Cod, AuxTI_Desc) VALUES (?, ?)", Cod, Tipo)
            ' The del flag is set from StartsWith("B"), so only type A stays linked to a live
            ' RevTipInterv row.
            Executar("INSERT INTO RevTipInterv (rti_Revisao, rti_Interv, del) VALUES (?, ?, ?)", Revisao, Cod, Tipo.StartsWith("B"))
        Next
        Dim Config As F_Config = Abrir()
        Config.Tabs.SelectedIndex = 1

        ' Deleting A is refused with en_Interv after its confirmation; B is then confirmed, marked
        ' del = 1 and removed from the list, giving three messages in that order.
        For Each Indice As Integer In New Integer() {0, 1}
            Config.lst_Intervencao.SelectedIndex = Indice
            BotaoBarra(Config.ToolBar1, 2) ' Apagar? Sim
        Next
        Assert.Equal(New String() {LoadResGlobal.GetString("en_Apagar"), LoadResGlobal.GetString("en_Interv"), LoadResGlobal.GetString("en_Apagar")}, Mensagens.ToArray)
        Assert.Equal("B apagado", Escalar("SELECT AuxTI_Desc FROM Aux_TipInterv WHERE del = 1"))
        Assert.Equal(New String() {"A usado"}, Config.lst_Intervencao.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray)
        Config.Close()
    End Sub

    <Fact>
    Public Sub EdicaoDeTipoGuardadaAoEscolherOutroERecusadaAoFechar()
        NovoArranque()
        For Each Tipo As String In New String() {"Pneus", "Travões"}
            Executar("INSERT INTO Aux_TipInterv (AuxTI_Cod, AuxTI_Desc) VALUES (?, ?)", Guid.NewGuid, Tipo)
        Next
        Dim Config As F_Config = Abrir()
        Config.Tabs.SelectedIndex = 1
        Config.lst_Intervencao.SelectedIndex = 0
        ' The KeyPress call marks the text as edited, so choosing another item asks to save; the
        ' Yes stores "Pneus novos", and the box then shows the chosen "Travões".
        Config.txb_Interv.Text = "Pneus novos" : Chamar(Config, "txb_Interv_KeyPress", Config.txb_Interv, New KeyPressEventArgs("s"c))
        Config.lst_Intervencao.SelectedIndex = 1 ' Gravar alterações? Sim
        Assert.Equal("Pneus novos", Escalar("SELECT AuxTI_Desc FROM Aux_TipInterv WHERE upd = 1"))
        Assert.Equal("Travões", Config.txb_Interv.Text)

        Config.txb_Interv.Text = "Travões ABS" : Chamar(Config, "txb_Interv_KeyPress", Config.txb_Interv, New KeyPressEventArgs("S"c))
        ' No to the save question at closing still closes the form, and the second edit is never
        ' written.
        Responder(MsgBoxResult.No)
        Config.Close()
        Assert.True(Config.IsDisposed)
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Aux_TipInterv WHERE AuxTI_Desc = 'Travões ABS'")))
    End Sub

End Class
