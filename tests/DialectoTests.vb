' O SQL do SQL Server Compact que os ecrãs enviam, tal como o programa o envia
Public Class DialectoTests

    <Fact>
    Public Sub RotuloDoVeiculoJuntaMarcaEModeloComGuidsEmMinusculas()
        NovoArranque()
        ' ve_Combust aponta para uma linha que InfoDefault gravou com o GUID em maiúsculas
        Executar("INSERT INTO Veiculos (ve_Marca, ve_Modelo, ve_Matricula, ve_Km, ve_Miles, ve_Combust, ve_KmIni, ve_MiIni) " &
                 "VALUES ('Fiat', 'Punto', 'BB-22-22', 500, 311, ?, 0, 0)", New Guid("440b3620-d04e-40b0-bcf9-af2dc6420d7d"))
        Dim Abastec As New F_Abastec
        Assert.True(Abastec.Iniform())
        Abastec.Show()
        IniciarVigia()
        Abastec.cmb_Veiculo.SelectedIndex = 0
        Assert.Equal("Fiat Punto", Abastec.lbl_Veiculo.Text)
        Assert.IsType(Of Guid)(Escalar("SELECT ve_Cod FROM Veiculos"))
        Abastec.Dispose()
    End Sub

End Class
