' Estatísticas (F_Estatistica): o último abastecimento e os totais de um veículo
Public Class EstatisticaTests

    Private Shared ReadOnly Gasolina95 As New Guid("3A8EE8CF-AD53-424E-92DB-8EF0DE48F972") ' 0,94 por litro

    ' Base de dados nova com um veículo que partiu dos 10000 km e está nos 10900; o ecrã aberto pelo
    ' menu (Diversos > Estatísticas) com o veículo escolhido
    Private Function Abrir(ByVal ParamArray Abastecimentos() As Object) As F_Estatistica
        NovoArranque()
        Dim Veiculo As Guid = Guid.NewGuid
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Combust, ve_KmIni, ve_MiIni, ve_Km, ve_Miles) " &
                 "VALUES (?, 'Opel', 'Astra', '11-AA-22', ?, 10000, 6215, 10900, 6774)", Veiculo, Gasolina95)
        ' Abastecimentos is read in groups of three (date, km, litres), so its length must be a
        ' multiple of three, or Abastecimentos(i + 1) or (i + 2) runs past the end; with no
        ' arguments the loop never runs and the vehicle has no fuel-ups.
        For i As Integer = 0 To Abastecimentos.Length - 1 Step 3 ' data, km, litros
            ' Only date, km and litres vary between rows; every row is a full tank of the
            ' vehicle's own fuel, so the figures on screen depend on those three values alone.
            Executar("INSERT INTO Abastecimentos (ab_Veiculo, ab_Data, ab_Km, ab_Miles, ab_CustoL, ab_CustoG, ab_Combust, ab_Litros, " &
                     "ab_Galoes, ab_DepCheio, ab_ValorL, ab_ValorG) VALUES (?, ?, ?, 0, 1.5, 0.33, ?, ?, 0, 1, 0, 0)",
                     Veiculo, Abastecimentos(i), Abastecimentos(i + 1), Gasolina95, Abastecimentos(i + 2))
        Next
        Dim Menu As New F_Menu
        IniciarVigia()
        Chamar(Menu, "mnu_Estatisticas_Click", Nothing, Nothing)
        ' Last takes the most recently opened F_Estatistica, which is the one the click just
        ' opened.
        Dim Estatistica As F_Estatistica = Application.OpenForms.OfType(Of F_Estatistica)().Last()
        ' Index 0 is the single vehicle inserted above; the tests read the boxes right after this,
        ' so choosing it must fill them.
        Estatistica.cmb_Veiculo.SelectedIndex = 0
        Return Estatistica
    End Function

    <Fact>
    Public Sub ConsumoDeDoisAbastecimentosComoAMao()
        Dim Estatistica As F_Estatistica = Abrir(New Date(2024, 3, 1), 10400, 30, New Date(2024, 3, 15), 10900, 40)
        ' Último: 10900 - 10400 = 500 km, 40 l, 100 * 40 / 500 = 8 l, 0,94 * 40 = 37,6, 0,94 * 8 = 7,52
        ' Totais: 10900 - 10000 = 900 km, 70 l, 100 * 70 / 900 = 7,78 l, 0,94 * 70 = 65,8, 0,94 * 7,78 = 7,31
        Dim Ecra() As TextBox = {Estatistica.txb_OdomUlt, Estatistica.txb_QuantUlt, Estatistica.txb_ConsUlt, Estatistica.txb_ValorUlt, Estatistica.txb_TotalUlt,
                                 Estatistica.txb_OdomTot, Estatistica.txb_QuantTot, Estatistica.txb_ConsTot, Estatistica.txb_ValorTot, Estatistica.txb_TotalTot}
        ' DecSep is swapped for a dot so the expected strings hold under any culture's decimal
        ' separator.
        Assert.Equal(New String() {"500", "40", "8", "37.6", "7.52", "900", "70", "7.78", "65.8", "7.31"},
                     Ecra.Select(Function(t) t.Text.Replace(DecSep, ".")).ToArray)
        Assert.Equal("Opel Astra", Estatistica.lbl_Veiculo.Text)
        Assert.False(Estatistica.lbl_SemAbastec.Visible)
        Assert.Empty(Mensagens)
        Estatistica.Close()
    End Sub

    <Fact>
    Public Sub VeiculoSemAbastecimentosDizQueNaoHa()
        Dim Estatistica As F_Estatistica = Abrir()
        Assert.True(Estatistica.lbl_SemAbastec.Visible)
        ' Joining the two texts checks in one assert that both the totals box and the last-fuel-up
        ' box stay empty.
        Assert.Equal("", Estatistica.txb_ConsTot.Text & Estatistica.txb_OdomUlt.Text)
        Assert.Empty(Mensagens)
        Estatistica.Close()
    End Sub

    <Fact>
    Public Sub AbastecimentoApagadoEReintroduzidoNaoConta()
        ' The 99 l and 40 l rows share date and km, so which one counts as the last fuel-up
        ' depends on the deleted flag alone.
        Dim Estatistica As F_Estatistica = Abrir(New Date(2024, 3, 1), 10400, 30, New Date(2024, 3, 15), 10900, 99, New Date(2024, 3, 15), 10900, 40)
        Executar("UPDATE Abastecimentos SET del = 1 WHERE ab_Litros = 99")
        ' Setting index 0 again would not change the selection, so it goes through -1 first to
        ' make the form read the table again after the update.
        Estatistica.cmb_Veiculo.SelectedIndex = -1 : Estatistica.cmb_Veiculo.SelectedIndex = 0
        Assert.Equal("40", Estatistica.txb_QuantUlt.Text)
        Estatistica.Close()
    End Sub

End Class
