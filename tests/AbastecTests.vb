' Abastecimentos (F_Abastec): um abastecimento guardado pelo ecrã, e as regras em que assenta
Public Class AbastecTests

    Private Shared ReadOnly Veiculo As New Guid("7E2B9A41-6C3D-4F58-8A1E-2B3C4D5E6F70")

    ' Base de dados nova com um veículo a gasóleo (0,69 por litro) a 10000 km e os abastecimentos
    ' dados (data, km); o ecrã aberto como o menu, o veículo escolhido (abre a pesquisa, que acaba
    ' em Ok sem critérios) e um abastecimento novo: data de hoje, o combustível do veículo e o seu preço
    Private Function Preparar(ByVal ParamArray Anteriores() As Object) As F_Abastec
        NovoArranque()
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Km, ve_Miles, ve_Combust, ve_KmIni, ve_MiIni) " &
                 "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", Veiculo, "Seat", "Ibiza", "11-AA-22", 10000, 6215,
                 New Guid("440B3620-D04E-40B0-BCF9-AF2DC6420D7D"), 0, 0)
        For i As Integer = 0 To Anteriores.Length - 1 Step 2
            Executar("INSERT INTO Abastecimentos (ab_Cod, ab_Veiculo, ab_Data, ab_Km, ab_Miles, ab_CustoL, ab_CustoG, ab_Combust, " &
                     "ab_Litros, ab_Galoes, ab_DepCheio, ab_ValorL, ab_ValorG) VALUES (?, ?, ?, ?, 0, 1, 1, ?, 30, 6, 1, 30, 6)",
                     Guid.NewGuid, Veiculo, Anteriores(i), Anteriores(i + 1), New Guid("440B3620-D04E-40B0-BCF9-AF2DC6420D7D"))
        Next

        Dim Abastec As New F_Abastec
        Assert.True(Abastec.Iniform())
        Abastec.Show()
        IniciarVigia()
        Abastec.cmb_Veiculo.SelectedIndex = 0
        BotaoBarra(Abastec.ToolBar1, 6) ' Ok
        BotaoBarra(Abastec.ToolBar1, 8) ' Novo
        Return Abastec
    End Function

    <Fact>
    Public Sub AbastecimentoGuardaAsDuasUnidadesESobeOOdometroDoVeiculo()
        Dim Abastec As F_Abastec = Preparar(Today.AddDays(-7), 9500)
        Assert.Equal("Seat Ibiza", Abastec.lbl_Veiculo.Text)
        Assert.Equal("0.69", Abastec.txb_CustoLtr.Text.Replace(DecSep, "."))

        Abastec.txb_NKm.Text = "10500"
        Abastec.txb_Quantidade.Text = "40"
        Chamar(Abastec, "txb_Quant_KeyUp", Abastec.txb_Quantidade, Nothing) ' total automático
        Assert.Equal("27.6", Abastec.txb_Total.Text.Replace(DecSep, "."))
        BotaoBarra(Abastec.ToolBar1, 9) ' Gravar

        Dim Galoes As Single = Conversoes(3, 40), CustoG As Single = Conversoes(4, 0.69), ValorG As Single = 27.6
        Dim Sql As String = "SELECT {0} FROM Abastecimentos WHERE del=0 AND ins=1 AND ab_Veiculo=? AND ab_Km=10500 AND ab_Miles=? AND ab_Litros=40"
        Assert.Equal(1, CInt(Escalar(String.Format(Sql, "COUNT(1)"), Veiculo, CInt(Conversoes(1, 10500)))))
        For Each Valor As Object() In New Object()() {New Object() {"ab_Galoes", Galoes}, New Object() {"ab_CustoL", 0.69}, New Object() {"ab_CustoG", CustoG},
                                                      New Object() {"ab_ValorL", 27.6}, New Object() {"ab_ValorG", ValorG}}
            Assert.Equal(CDbl(Valor(1)), CDbl(Escalar(String.Format(Sql, Valor(0)), Veiculo, CInt(Conversoes(1, 10500)))), 3)
        Next
        Assert.Equal(10500, CInt(Escalar("SELECT ve_Km FROM Veiculos WHERE ve_Cod=?", Veiculo)))
        Assert.Equal(CInt(Conversoes(1, 10500)), CInt(Escalar("SELECT ve_Miles FROM Veiculos WHERE ve_Cod=?", Veiculo)))
        ' O ecrã mostra o abastecimento guardado, o mais recente dos dois
        Assert.Equal("1/2", Abastec.lbl_TotalReg.Text)
        Assert.Equal("10500", Abastec.txb_NKm.Text)
        Abastec.Close()
    End Sub

    <Fact>
    Public Sub OdometroForaDosAbastecimentosVizinhosERecusado()
        Dim Abastec As F_Abastec = Preparar(Today.AddDays(-10), 9000, Today.AddDays(-2), 9800)
        CType(Campo(Abastec, "_dtp_Data"), DateTimePicker).Value = Today.AddDays(-5)
        Abastec.txb_Quantidade.Text = "40"
        Abastec.txb_Total.Text = "27.6"
        Dim Recusa As String = SubstituirTexto(Abastec.LoadResLocal.GetString("en_OdomInv"), vbCrLf)

        For Each Km As String In New String() {"8900", "9900"} ' abaixo do anterior, acima do seguinte
            Mensagens.Clear()
            Abastec.txb_NKm.Text = Km
            BotaoBarra(Abastec.ToolBar1, 9)
            Assert.Equal(New String() {Recusa}, Mensagens.ToArray())
        Next
        Assert.Equal(2, CInt(Escalar("SELECT COUNT(1) FROM Abastecimentos")))
        Assert.Equal(10000, CInt(Escalar("SELECT ve_Km FROM Veiculos")))
        BotaoBarra(Abastec.ToolBar1, 11) ' Cancelar: o abastecimento novo é deitado fora
        Abastec.Close()
    End Sub

    <Fact>
    Public Sub AbastecimentoEditadoPesquisadoEApagadoNaGrelha()
        Dim Abastec As F_Abastec = Preparar(Today.AddDays(-10), 9000, Today.AddDays(-5), 9500)
        BotaoBarra(Abastec.ToolBar1, 11) ' Cancelar o novo: 1/2, o de 9500 km
        ' Mudado para antes do outro e abaixo do odómetro do veículo: o Não à pergunta deixa o ecrã
        ' aberto; gravado, é mostrado no seu novo lugar
        CType(Campo(Abastec, "_dtp_Data"), DateTimePicker).Value = Today.AddDays(-12)
        Abastec.txb_NKm.Text = "8000"
        Responder(MsgBoxResult.Yes, MsgBoxResult.No)
        Abastec.Close()
        Assert.False(Abastec.IsDisposed)
        Responder(MsgBoxResult.Yes)
        BotaoBarra(Abastec.ToolBar1, 9)
        Assert.Equal("8000", Abastec.txb_NKm.Text)
        Assert.Equal("2/2", Abastec.lbl_TotalReg.Text)

        ' Pesquisa sem critérios: o primeiro é o mostrado
        BotaoBarra(Abastec.ToolBar1, 5)
        BotaoBarra(Abastec.ToolBar1, 6)
        Assert.Equal("9000", Abastec.txb_NKm.Text)
        Assert.Equal("1/2", Abastec.lbl_TotalReg.Text)

        ' Na grelha, a linha escolhida é a que se apaga
        Chamar(Abastec, "pic_Grelha_Click", Nothing, Nothing)
        Abastec.dGrid.CurrentRowIndex = 1
        Responder(MsgBoxResult.Yes)
        BotaoBarra(Abastec.ToolBar1, 10)
        Assert.Equal(8000, CInt(Escalar("SELECT ab_Km FROM Abastecimentos WHERE del=1")))
        Abastec.Close()
    End Sub

    <Fact>
    Public Sub AbastecimentoSemQuantidadeNaoGuardaNada()
        Dim Abastec As F_Abastec = Preparar(Today.AddDays(-7), 9500)
        Abastec.txb_NKm.Text = "10500"
        Abastec.txb_Total.Text = "27.6"
        BotaoBarra(Abastec.ToolBar1, 9)

        Assert.Contains(Mensagens, Function(m) m.Contains(LoadResGlobal.GetString("en_ValQuant")))
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM Abastecimentos")))
        Assert.Equal(10000, CInt(Escalar("SELECT ve_Km FROM Veiculos")))
        BotaoBarra(Abastec.ToolBar1, 11)
        Abastec.Close()
    End Sub

End Class
