' Idioma (F_Idiomas): a língua escolhida fica guardada e o menu passa a mostrá-la
Public Class IdiomasTests

    ' Carrega numa bandeira do ecrã de idiomas, como o utilizador
    Private Sub Bandeira(ByVal Idiomas As F_Idiomas, ByVal Pic As PictureBox)
        Chamar(Idiomas, "pics_Idiomas_MouseDown", Pic, New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
    End Sub

    <Fact>
    Public Sub PortuguesGuardadoEOMenuEmPortugues()
        NovoArranque()
        Dim Menu As New F_Menu
        ' O menu abre o ecrã de idiomas como diálogo: a bandeira portuguesa é tocada quando aparece
        Dim Toque As New Timer With {.Interval = 50, .Enabled = True}
        AddHandler Toque.Tick, Sub()
                                   For Each Idiomas As F_Idiomas In Application.OpenForms.OfType(Of F_Idiomas)().ToList
                                       Toque.Enabled = False
                                       Bandeira(Idiomas, Idiomas.pic_PT)
                                   Next
                               End Sub
        IniciarVigia() ' Mudar o idioma? Sim
        Chamar(Menu, "mnu_Idioma_Click", Nothing, Nothing)

        Assert.Equal(New String() {LoadResGlobal.GetString("en_MudarIdioma")}, Mensagens.ToArray)
        Assert.Equal("Configurações", Menu.mnu_Config.Text)
        Assert.Equal("Estatísticas", Menu.mnu_Estatisticas.Text)
        AppIdioma = "en"
        Assert.True(VerConfig())
        Assert.Equal("pt", AppIdioma)
        Menu.Dispose()
    End Sub

    <Fact>
    Public Sub OutraBandeiraDizQueOIdiomaNaoExiste()
        NovoArranque()
        Dim Idiomas As New F_Idiomas
        Idiomas.Show()
        IniciarVigia()
        Bandeira(Idiomas, Idiomas.pic_ES)

        Assert.Equal(New String() {LoadResGlobal.GetString("en_IdiomaInd")}, Mensagens.ToArray)
        Assert.False(Idiomas.ChangeForm)
        Assert.Equal("en", Escalar("SELECT AppCon_Idioma FROM App_Config"))
        Idiomas.Close()
    End Sub

End Class
