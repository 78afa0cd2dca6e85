Imports System.IO

' Arranque, período experimental, registo, actualização on-line e ajuda (F_Menu, F_SerialNum)
Public Class ArranqueTests

    ''' <summary>
    ''' Writes the install date as three separate values (day, month, year) under "KL v2.1", so a
    ''' test can move the start of the trial period back before showing F_Menu.
    ''' </summary>
    Private Shared Sub DataInstalacao(ByVal Dia As Date)
        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Dia.Day, "dd")
        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Dia.Month, "MM")
        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Dia.Year, "yyyy")
    End Sub

    ''' <summary>
    ''' Reads the "Block" value of the program's key as a Boolean; the trial tests expect False
    ''' before the period runs out and True after it.
    ''' </summary>
    Private Shared Function Bloqueado() As Boolean
        Dim Valor As Boolean
        RegKeySoftwareRenvotiaApp.QueryValue(Valor, "Block", 255)
        Return Valor
    End Function

    <Fact>
    Public Sub PrimeiroArranqueCriaBaseDeDadosERegistaOInicioDoPeriodo()
        ' NovoArranque deletes the database and registry files first, so Main rebuilds them: the
        ' checks expect five fuel rows, one configuration row and no vehicles.
        NovoArranque()
        Assert.Equal(5, CInt(Escalar("SELECT COUNT(1) FROM Aux_Combustivel")))
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM App_Config")))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Veiculos")))
        Dim Dia As String = ""
        ' The period start is stored as today's day of the month in "dd", read back and compared
        ' as text.
        RegKeySoftwareRenvotiaApp.QueryValue(Dia, "dd", 255)
        Assert.Equal(Today.Day.ToString, Dia)
        Assert.False(Bloqueado())
    End Sub

    <Fact>
    Public Sub PeriodoExperimentalAbreAteAoDia29EBloqueiaNoDia30()
        NovoArranque()
        ' Twenty-nine days back is still inside the period, so showing the menu must raise no
        ' message containing "Kilometer" and must leave Block False.
        DataInstalacao(Today.AddDays(-29))
        Dim Menu As New F_Menu
        Menu.Show()
        Assert.DoesNotContain(Mensagens, Function(m) m.Contains("Kilometer"))
        Assert.False(Bloqueado())
        Menu.Dispose()

        DataInstalacao(Today.AddDays(-30))
        ' At thirty days a message box appears, and the queued No answers it; afterwards Block
        ' reads True.
        Responder(MsgBoxResult.No)
        Menu = New F_Menu
        Menu.Show()
        ' The expected text is the resource string after SubstituirTexto puts "Kilometer" and a CR
        ' LF pair into it, as the screen does.
        Assert.Contains(SubstituirTexto(LoadResGlobal.GetString("en_UseLimite"), "Kilometer", Chr(13) & Chr(10)), Mensagens)
        Assert.True(Bloqueado())
        Menu.Dispose()
    End Sub

    <Fact>
    Public Sub CodigoErradoERecusado()
        NovoArranque()
        Dim Serial As New F_SerialNum
        Serial.Iniform()
        Serial.Show()
        Serial.txb_Cod1.Text = "8135" : Serial.txb_Cod2.Text = "12345" : Serial.txb_Cod3.Text = "12345"
        ' Without the timer the modal message box raised by pic_Ok_Click would block the test; it
        ' is answered with its default button.
        IniciarVigia()
        Chamar(Serial, "pic_Ok_Click", Nothing, Nothing)
        Assert.Equal(New String() {"Invalid Product Identification Code!"}, Mensagens.ToArray)
        Assert.False(Serial.fResult)
        Assert.Equal("-", gActiveID)
        Serial.Dispose()
    End Sub

    <Fact>
    Public Sub PublicidadeSemFicheiroMostraSoUmErro()
        NovoArranque()
        ' The advert's dates cover today but it has no pub_FileName, so showing the menu must
        ' produce exactly one error message.
        Executar("INSERT INTO Publicidade (pub_Local, pub_Inicio, pub_Fim) VALUES (0, ?, ?)", Today.AddDays(-1), Today.AddDays(5))
        IniciarVigia()
        Dim Menu As New F_Menu
        Menu.Show()
        Assert.Single(Mensagens)
        Menu.Dispose()
    End Sub

    <Fact>
    Public Sub ActualizacaoOnLineDeixaAsTabelasComoOServicoResponde()
        NovoArranque()
        Executar("INSERT INTO Publicidade (pub_Local, pub_Inicio, pub_Fim, pub_FileName) VALUES (0, ?, ?, 'velha.jpg')", Today.AddDays(-10), Today.AddDays(-1))
        Executar("INSERT INTO Publicidade (pub_Local, pub_Inicio, pub_Fim, pub_FileName) VALUES (0, ?, ?, 'actual.jpg')", Today.AddDays(-1), Today.AddDays(5))
        Dim Menu As New F_Menu
        ' Yes is queued for the confirmation that mnu_OnLine_Click asks before updating.
        Responder(MsgBoxResult.Yes)
        Chamar(Menu, "mnu_OnLine_Click", Nothing, Nothing)
        Assert.Contains(LoadResGeral.GetString("en_Actualizado"), Mensagens)
        Assert.Equal("actual.jpg", Escalar("SELECT pub_FileName FROM Publicidade"))
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(1) FROM Publicidade")))
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(1) FROM Actualizacoes")))
        Menu.Dispose()
    End Sub

    <Fact>
    Public Sub AjudaAbreAPaginaDoIdioma()
        ' Um xdg-open de teste regista a página que lhe pedem para abrir
        Dim Pasta As String = Path.Combine(Path.GetTempPath, "km_abrir")
        ' The fake xdg-open script writes its first argument to aberto.txt; chmod makes it
        ' executable, and putting its folder first on PATH makes it the one that is found.
        Directory.CreateDirectory(Pasta)
        File.Delete(Path.Combine(Pasta, "aberto.txt"))
        File.WriteAllText(Path.Combine(Pasta, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & Pasta & "/aberto.txt""" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & Pasta & "/xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Pasta & ":" & Environment.GetEnvironmentVariable("PATH"))
        NovoArranque("pt")
        Dim Menu As New F_Menu
        IniciarVigia()
        Chamar(Menu, "mnu_Ajuda_Click", Nothing, Nothing)
        ' The page opens in another process, so the test waits up to 50 times 100 ms for the file
        ' to appear.
        For i As Integer = 1 To 50
            If File.Exists(Pasta & "/aberto.txt") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Empty(Mensagens)
        Assert.Equal(GetAppPath() & "Help_pt.htm", File.ReadAllText(Pasta & "/aberto.txt").Trim)
        ' With AppIdioma set to "fr", the help call shows a single message naming Help_fr.htm
        ' instead of opening a page.
        AppIdioma = "fr"
        Chamar(Menu, "mnu_Ajuda_Click", Nothing, Nothing)
        Assert.Single(Mensagens)
        Assert.Contains("Help_fr.htm", Mensagens(0))
        Menu.Dispose()
    End Sub

End Class
