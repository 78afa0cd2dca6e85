''' <summary>
''' The Vehicles screen (F_Veiculos), opened as the main menu opens it: New F_Veiculos, Show.
''' </summary>
Public Class VeiculosTests

    ' Plate, make, model, fuel and initial odometer are the required fields.
    Private Sub Preencher(ByVal f As F_Veiculos, ByVal Matricula As String)
        f.txb_Matricula.Text = Matricula
        f.txb_Marca.Text = "Renault"
        f.txb_Modelo.Text = "Clio"
        f.cmb_Combustivel.SelectedIndex = 3
        f.txb_Mes.Text = "5"
        f.txb_Ano.Text = "2015"
        f.txb_KmIni.Text = "1000"
        f.txb_RevKm.Text = "15000"
    End Sub

    <Fact>
    Public Sub VeiculoNovoFicaNasDuasUnidadesEAbastecimentosOferecemNo()
        NovoArranque()
        Responder(MsgBoxResult.No) ' "no vehicles yet, add one now?"
        Dim f As New F_Veiculos
        f.Show()
        BotaoBarra(f.ToolBar1, 6) ' New
        Preencher(f, "12-AB-34")
        BotaoBarra(f.ToolBar1, 7) ' Save

        ' Typed in km (App_Km): the miles columns come from Conversoes, 1000 / 1.609 = 621.5 -> 622.
        Dim Sql As String = "SELECT {0} FROM Veiculos WHERE ve_Matricula = ? AND ins = 1 AND del = 0"
        Assert.Equal(1000, CInt(Escalar(String.Format(Sql, "ve_KmIni"), "12-AB-34")))
        Assert.Equal(622, CInt(Escalar(String.Format(Sql, "ve_MiIni"), "12-AB-34")))
        Assert.Equal(1000, CInt(Escalar(String.Format(Sql, "ve_Km"), "12-AB-34")))
        Assert.Equal(622, CInt(Escalar(String.Format(Sql, "ve_Miles"), "12-AB-34")))
        Assert.Equal(9323, CInt(Escalar(String.Format(Sql, "ve_RevMi"), "12-AB-34")))
        Assert.Equal("1/1", f.lbl_TotalReg.Text)
        f.Close()

        ' The refuelling screen lists it by plate, with its fuel (Diesel, AuxComb_Res 3) as default.
        Dim Abastec As New F_Abastec
        Assert.True(Abastec.Iniform())
        Dim Item As C_CombosGUIDOpcional = Abastec.cmb_Veiculo.Items(0)
        Assert.Equal("12-AB-34", Item.Descricao)
        Assert.Equal(3, CInt(Escalar("SELECT AuxComb_Res FROM Aux_Combustivel WHERE AuxComb_Cod = ?", New Guid(Item.Opcional))))
        Abastec.Dispose()
    End Sub

    <Fact>
    Public Sub SemMatriculaNadaEGravado()
        NovoArranque()
        Responder(MsgBoxResult.Yes) ' "no vehicles yet, add one now?" opens a new vehicle
        Dim f As New F_Veiculos
        f.Show()
        Preencher(f, "")
        BotaoBarra(f.ToolBar1, 7) ' Save

        Assert.Equal(LoadResGlobal.GetString("en_Obrig") & vbCrLf & "Plate", Mensagens(Mensagens.Count - 1))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Veiculos")))
        Assert.True(f.bt_Save.Visible) ' still editing the new vehicle

        Responder(MsgBoxResult.No) ' closing: do not save
        f.Close()
    End Sub

End Class
