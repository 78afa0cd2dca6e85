Imports System.IO

' Exportação (F_Export): o assistente escreve um ficheiro por tabela escolhida na pasta dos documentos
Public Class ExportTests

    ' O assistente aberto pelo menu (Diversos > Exportação) e passado ao passo dos dados a exportar
    Private Function Abrir() As F_Export
        Dim Menu As New F_Menu
        IniciarVigia()
        Chamar(Menu, "mnu_Export_Click", Nothing, Nothing)
        Dim Export As F_Export = Application.OpenForms.OfType(Of F_Export)().Last()
        ' The first Next leaves the opening step, and the data boxes are then cleared so each test
        ' exports only what it ticks.
        Export.bt_Next.PerformClick()
        For Each Dados As CheckBox In New CheckBox() {Export.chk_Veiculos, Export.chk_Desloc, Export.chk_Abastecimentos, Export.chk_Revisoes, Export.chk_Despesas}
            Dados.Checked = False
        Next
        Return Export
    End Function

    ' Exporta os abastecimentos de um Seat com duas linhas; Escolher acerta o passo dos formatos.
    ' O ficheiro vai para a pasta pessoal de quem corre os testes: um que lá esteja com o mesmo nome é
    ' posto de lado e devolvido no fim
    Private Function Exportar(ByVal Nome As String, ByVal Escolher As Action(Of F_Export)) As String()
        NovoArranque()
        Dim Veiculo As Guid = Guid.NewGuid, Gasoleo As New Guid("440B3620-D04E-40B0-BCF9-AF2DC6420D7D")
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Modelo, ve_Matricula, ve_Combust, ve_KmIni, ve_MiIni) VALUES (?, 'Seat', 'Ibiza', '11-AA-22', ?, 0, 0)", Veiculo, Gasoleo)
        ' The two rows differ in the full-tank flag (True here, False below), which gives the two
        ' FullTank values seen in Linhas.
        Executar("INSERT INTO Abastecimentos (ab_Veiculo, ab_Data, ab_Km, ab_Miles, ab_CustoL, ab_CustoG, ab_Combust, ab_Litros, ab_Galoes, ab_DepCheio, ab_ValorL, ab_ValorG) " &
                 "VALUES (?, ?, 10400, 6463, 1.5, 0.33, ?, 40, 8.8, ?, 60, 13.2)", Veiculo, New Date(2024, 3, 1), Gasoleo, True)
        Executar("INSERT INTO Abastecimentos (ab_Veiculo, ab_Data, ab_Km, ab_Miles, ab_CustoL, ab_CustoG, ab_Combust, ab_Litros, ab_Galoes, ab_DepCheio, ab_ValorL, ab_ValorG) " &
                 "VALUES (?, ?, 10900, 6774, 1.25, 0.27, ?, 30, 6.6, ?, 37.5, 8.25)", Veiculo, New Date(2024, 3, 15), Gasoleo, False)
        Dim Ficheiro As String = Path.Combine(OpenNETCF.WinAPI.Core.GetSystemFolderPath(OpenNETCF.WinAPI.Core.SystemFolders.Personal), Nome)
        ' GetTempFileName creates an empty file; deleting it leaves a unique free name, since
        ' File.Move fails when its destination already exists.
        Dim Guardado As String = Path.GetTempFileName()
        File.Delete(Guardado)
        If File.Exists(Ficheiro) Then File.Move(Ficheiro, Guardado)
        Try
            Dim Export As F_Export = Abrir()
            Export.chk_Abastecimentos.Checked = True
            ' Next moves from the data step to the formats step, where Escolher changes settings
            ' before the last Next and Terminar write the file.
            Export.bt_Next.PerformClick()
            Escolher(Export)
            Export.bt_Next.PerformClick()
            Export.bt_Terminar.PerformClick()

            Assert.Contains(Path.GetFileName(Ficheiro), Export.lbl_Info.Text)
            Assert.True(Export.bt_Fechar.Visible)
            Assert.Empty(Mensagens)
            Export.bt_Fechar.PerformClick()
            ' The lines are read before the Finally block runs, because that block deletes the
            ' exported file and moves any file set aside back under its name.
            Return File.ReadAllLines(Ficheiro).Select(Function(l) l.Replace(DecSep, ".")).ToArray
        Finally
            If File.Exists(Ficheiro) Then File.Delete(Ficheiro)
            If File.Exists(Guardado) Then File.Move(Guardado, Ficheiro)
        End Try
    End Function

    ''' <summary>
    ''' Rows come newest first (15/03 before 01/03); text fields are quoted, dates are dd/MM/yy, a
    ''' full tank shows [x] and otherwise a space, and each line ends with the separator.
    ''' </summary>
    Private ReadOnly Linhas As String() = {"Plate;Vehicle;Date;Odometer;Quantity;Cost;Amount;FullTank;",
                                           """11-AA-22"";""Seat Ibiza"";""15/03/24"";10900;30;1.25;37.5; ;",
                                           """11-AA-22"";""Seat Ibiza"";""01/03/24"";10400;40;1.5;60;[x];"}

    <Fact>
    Public Sub AbastecimentosExportadosComCabecalhoELinhas()
        ' formato .csv, data no nome
        Assert.Equal(Linhas, Exportar("Refuellings_" & Format(Today, "dd_MM_yyyy") & ".csv", Sub(Export) Return))
    End Sub

    <Fact>
    Public Sub AspasNoTextoSaoDobradas()
        ' Escolher runs after the data step, so the model is renamed before the export reads it;
        ' quotes inside the quoted field come out doubled, as "Seat Ibiza ""FR""".
        Assert.Equal(Linhas.Select(Function(l) l.Replace("Ibiza", "Ibiza """"FR""""")),
                     Exportar("Refuellings_" & Format(Today, "dd_MM_yyyy") & ".csv", Sub(Export) Executar("UPDATE Veiculos SET ve_Modelo = ?", "Ibiza ""FR""")))
    End Sub

    ' .txt, Tab e ' escolhidos com as setas: cada tecla entra na fila de mensagens da lista, como a do teclado
    <Fact>
    Public Sub FormatoEscolhidoPeloTeclado()
        Dim Teclas = Sub(Lista As ComboBox, Setas As Integer)
                         Lista.Focus()
                         ' Msg and XplatUI.PostMessage are internal to the Windows Forms assembly,
                         ' so the posting method is found by reflection with its exact parameter
                         ' types.
                         Dim Msg As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
                         Dim PostMessage As Reflection.MethodInfo = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage",
                             Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static, Nothing, {GetType(IntPtr), Msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)
                         ' Keys go to whichever child of the list holds focus (such as its edit
                         ' box), or to the list itself when none does.
                         Dim Alvo As IntPtr = If(Lista.Controls.Cast(Of Control).FirstOrDefault(Function(c) c.Focused), Lista).Handle
                         ' Down is pressed Setas times, each a step from the current entry, then
                         ' Enter confirms it.
                         For Each Tecla As Keys In Enumerable.Repeat(Keys.Down, Setas).Concat({Keys.Enter})
                             ' Each key is posted as WM_KEYDOWN (&H100) then WM_KEYUP (&H101), and
                             ' DoEvents handles each one before the next is posted.
                             For Each WM As Integer In {&H100, &H101}
                                 PostMessage.Invoke(Nothing, {Alvo, [Enum].ToObject(Msg, WM), New IntPtr(Tecla), IntPtr.Zero})
                                 Application.DoEvents()
                             Next
                         Next
                     End Sub
        ' Tab replaces the semicolon separator and an apostrophe replaces the double quote,
        ' matching the entries picked below.
        Assert.Equal(Linhas.Select(Function(l) l.Replace(";", vbTab).Replace("""", "'")),
                     Exportar("Refuellings.txt", Sub(Export)
                                                     ' Unticking it drops the date from the name, so the
                                                     ' file is plain Refuellings.txt.
                                                     Export.chk_AddData.Checked = False
                                                     Teclas(Export.cmb_Formato, 1)
                                                     Teclas(Export.cmb_Separador, 3)
                                                     Teclas(Export.cmb_Limitador, 1)
                                                 End Sub))
    End Sub

    <Fact>
    Public Sub SemDadosEscolhidosNaoAvanca()
        NovoArranque()
        Dim Export As F_Export = Abrir()
        ' With no data ticked, Next shows one message and stays on the parameters panel.
        Export.bt_Next.PerformClick()
        Assert.Equal(New String() {Export.LoadResLocal.GetString("en_SemSelect")}, Mensagens.ToArray)
        Assert.True(Export.pnl_Parametros.Visible)

        Export.chk_Despesas.Checked = True ' só as despesas bastam
        Export.bt_Next.PerformClick()
        Assert.True(Export.pnl_Formatos.Visible)
        ' Single shows that the successful Next added no second message.
        Assert.Single(Mensagens)
        Export.Close()
    End Sub

End Class
