' Serviços (F_Revisoes): uma revisão com os tipos de intervenção feitos, e o que depende deles
Public Class RevisoesTests

    Private Shared ReadOnly Veiculo As New Guid("5D0C7C2E-3B1A-4F0E-9C55-0A1B2C3D4E5F")

    ' Base de dados nova com um veículo a 12000 km e três tipos de intervenção (a lista ordena-os
    ' pela descrição: Brakes, Oil, Tyres)
    Private Function Preparar() As F_Revisoes
        NovoArranque()
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Km, ve_Miles, ve_Combust, ve_KmIni, ve_MiIni) " &
                 "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", Veiculo, "Opel", "Corsa", "12-AB-34", 12000, 7458,
                 New Guid("B6A1D28D-155D-41DB-9FB6-83496F0CBDBA"), 0, 0)
        For Each Tipo As String In New String() {"Oil", "Brakes", "Tyres"}
            Executar("INSERT INTO Aux_TipInterv (AuxTI_Cod, AuxTI_Desc) VALUES (?, ?)", Guid.NewGuid, Tipo)
        Next

        ' Como o menu: Iniform e Show; o veículo ainda não tem revisões, e o ecrã propõe uma nova
        Dim Revisoes As New F_Revisoes
        Assert.True(Revisoes.Iniform())
        Revisoes.Show()
        Responder(MsgBoxResult.Yes)
        Revisoes.cmb_Veiculo.SelectedIndex = 0
        Return Revisoes
    End Function

    <Fact>
    Public Sub RevisaoComDoisTiposGuardaOsTiposQueAsDefinicoesNaoApagamEnquantoEmUso()
        Dim Revisoes As F_Revisoes = Preparar()
        Revisoes.txb_Km.Text = "12500"
        Revisoes.txb_Local.Text = "Garage"
        Revisoes.txb_Custo.Text = "80"
        Revisoes.lst_Interv.SetItemChecked(0, True)
        Revisoes.lst_Interv.SetItemChecked(1, True)
        BotaoBarra(Revisoes.ToolBar1, 6) ' Gravar

        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM Revisoes WHERE del=0 AND ins=1 AND re_Veiculo=? AND re_Km=12500 AND re_Miles=? AND re_Local='Garage'",
                                     Veiculo, CInt(Conversoes(1, 12500)))))
        Assert.Equal(2, CInt(Escalar("SELECT COUNT(1) FROM RevTipInterv INNER JOIN Revisoes ON rti_Revisao = re_Cod WHERE RevTipInterv.del=0 AND RevTipInterv.ins=1")))
        Assert.Equal(12500, CInt(Escalar("SELECT ve_Km FROM Veiculos WHERE ve_Cod=?", Veiculo)))
        Assert.Equal("1/1", Revisoes.lbl_TotalReg.Text)

        ' As definições recusam apagar "Oil", usado na revisão
        Dim Definicoes As New F_Config
        Definicoes.Show()
        Definicoes.Tabs.SelectedIndex = 1
        Definicoes.lst_Intervencao.SelectedIndex = 1
        Responder(MsgBoxResult.Yes)
        BotaoBarra(Definicoes.ToolBar1, 2) ' Apagar
        Assert.Contains(Mensagens, Function(m) m = LoadResGlobal.GetString("en_Interv"))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Aux_TipInterv WHERE del=1")))

        ' Apagada a revisão (e as suas intervenções), o tipo já se pode apagar
        Responder(MsgBoxResult.Yes, MsgBoxResult.No)
        BotaoBarra(Revisoes.ToolBar1, 7) ' Apagar
        Responder(MsgBoxResult.Yes)
        BotaoBarra(Definicoes.ToolBar1, 2)
        Assert.Equal("Oil", CStr(Escalar("SELECT AuxTI_Desc FROM Aux_TipInterv WHERE del=1")))
        Definicoes.Close()
        Revisoes.Close()
    End Sub

    <Fact>
    Public Sub RevisaoSemOdometroNaoGuardaNada()
        Dim Revisoes As F_Revisoes = Preparar()
        Revisoes.txb_Km.Text = ""
        Revisoes.lst_Interv.SetItemChecked(0, True)
        BotaoBarra(Revisoes.ToolBar1, 6)

        Assert.Contains(Mensagens, Function(m) m.Contains(LoadResGeral.GetString("en_Odometro")))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Revisoes")))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM RevTipInterv")))
        Responder(MsgBoxResult.No) ' ao fechar, a revisão nova é deitada fora
        Revisoes.Close()
    End Sub

End Class
