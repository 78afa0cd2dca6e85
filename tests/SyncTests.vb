Imports System.Data.SqlClient
Imports System.IO
Imports KilometerStubs

' Sincronização: o ecrã F_Sincronizacao, com o servidor e a base de dados escritos, liga-se ao servidor
' do PC (o substituto, arrancado aqui numa porta livre) e corre o F_Sync de cada botão.
Public Class SyncTests
    Implements IDisposable

    ''' <summary>
    ''' The server object started in the constructor; its Port goes into both LigacaoPC and the
    ''' screen's server box, and Dispose stops it.
    ''' </summary>
    Private ReadOnly Servidor As SqlServerStandIn
    ''' <summary>
    ''' A folder unique to each test instance ("N" gives the Guid without hyphens), so no two tests
    ''' share server files; Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly Pasta As String = Path.Combine(Path.GetTempPath(), "KilometerPC_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The fuel code written on every vehicle and refuelling here, the same one RevisoesTests uses
    ''' for its vehicle.
    ''' </summary>
    Private Const Combustivel As String = "B6A1D28D-155D-41DB-9FB6-83496F0CBDBA"

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so each test gets a fresh local database, its own
    ''' server, and no shared connection left over from an earlier test.
    ''' </summary>
    Public Sub New()
        NovoArranque()
        Servidor = SqlServerStandIn.Start(0, Pasta)
        RenvotiaDB = Nothing
    End Sub

    ''' <summary>
    ''' The shared connection is closed and the pools are cleared before the server stops, so no
    ''' pooled connection still holds the server when it stops and its folder is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If RenvotiaDB IsNot Nothing Then RenvotiaDB.Close()
        SqlConnection.ClearAllPools()
        Servidor.Stop()
        Directory.Delete(Pasta, True)
    End Sub

    ' A ligação à base de dados do PC, na forma em que o F_Sincronizacao a escreve
    Private Function LigacaoPC() As String
        ' The host and port are joined with a comma, the SQL Server form that the screen's server
        ' box also uses in Botao.
        Return "data source=127.0.0.1," & Servidor.Port & "; user id= sa; password= x; initial catalog=" & SqlServerStandIn.DefaultDatabase & "; persist security info=True;packet size=4096; Connect Timeout = 30;"
    End Function

    ' Executa SQL na base de dados do PC e devolve o primeiro valor
    Private Function PC(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
        Using Ligacao As New SqlConnection(LigacaoPC())
            Ligacao.Open()
            Dim Cmd As New SqlCommand(Sql, Ligacao)
            For i As Integer = 0 To Valores.Length - 1
                ' Parameters are named by position, so the SQL must refer to them as @p0, @p1 and
                ' so on in the order the values are passed.
                Cmd.Parameters.AddWithValue("@p" & i, Valores(i))
            Next
            ' ExecuteScalar gives the first column of the first row, or Nothing when the query
            ' returns no rows.
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    ' Um veículo escrito no Pocket PC, marcado como novo (ins=1) como os ecrãs o gravam
    Private Sub NovoVeiculo(ByVal Cod As Guid, ByVal Modelo As String)
        ' The fixed ve_Data is the value EnviarPoeNoPCOsRegistosDoPocketPC checks arrives
        ' unchanged on the PC.
        Executar("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Matricula, ve_Modelo, ve_Combust, ve_KmIni, ve_MiIni, ve_Data, ins) VALUES (?, 'Opel', '00-AA-00', ?, ?, 100, 62, ?, 1)", Cod, Modelo, New Guid(Combustivel), New Date(2024, 3, 5))
    End Sub

    ' Abre o ecrã como o menu, escreve o servidor e a base de dados e carrega num dos botões, respondendo Sim
    Private Sub Botao(ByVal Nome As String, Optional ByVal Sentido As Integer = 0, Optional ByVal Concluido As Boolean = True)
        Dim Ecra As New F_Sincronizacao
        Ecra.Show()
        Ecra.txb_Servidor.Text = "127.0.0.1," & Servidor.Port
        Ecra.txb_BaseDados.Text = SqlServerStandIn.DefaultDatabase
        Ecra.cmb_Sentido.SelectedIndex = Sentido
        ' Sincronizar pergunta uma vez, os outros botões duas
        If Nome = "pic_Sync_Click" Then Responder(MsgBoxResult.Yes) Else Responder(MsgBoxResult.Yes, MsgBoxResult.Yes)
        ' The handler runs synchronously with its confirmations already queued by Responder.
        Chamar(Ecra, Nome, Nothing, Nothing)
        ' A completed run disposes the screen, and a failed one leaves it open; the assertion
        ' message carries every dialog shown, so a failure shows why.
        Assert.True(Ecra.IsDisposed = Concluido, String.Join(" | ", Mensagens))
        If Not Concluido Then Ecra.Close()
    End Sub

    <Fact>
    Public Sub EnviarPoeNoPCOsRegistosDoPocketPC()
        Dim Veiculo As Guid = Guid.NewGuid, Apagado As Guid = Guid.NewGuid
        NovoVeiculo(Veiculo, "Astra")
        NovoVeiculo(Apagado, "Corsa")
        ' A deleted, no-longer-new vehicle, which the send must neither copy nor keep.
        Executar("UPDATE Veiculos SET del=1, ins=0 WHERE ve_Cod = ?", Apagado)
        Executar("INSERT INTO Abastecimentos (ab_Cod, ab_Veiculo, ab_Data, ab_Km, ab_Miles, ab_CustoL, ab_CustoG, ab_Combust, ab_Litros, ab_Galoes, ab_DepCheio, ab_ValorL, ab_ValorG, ins) VALUES (?, ?, ?, 600, 373, 1.5, 5.7, ?, 40, 8.8, 1, 60, 60, 1)", Guid.NewGuid, Veiculo, New Date(2024, 3, 6), New Guid(Combustivel))
        Executar("INSERT INTO Deslocacoes (de_Cod, de_Veiculo, de_Viagem, de_DataIni, de_KmIni, de_MilesIni, de_KmFim, de_MilesFim, de_Obs, ins) VALUES (?, ?, 'Porto', ?, 600, 373, 900, 559, NULL, 1)", Guid.NewGuid, Veiculo, New Date(2024, 3, 7))
        ' A row that exists only on the PC; the zero count afterwards shows the send replaces the
        ' PC's data rather than merging into it.
        PC("INSERT INTO Aux_TipInterv (AuxTI_Cod, AuxTI_Desc) VALUES (@p0, 'Só no PC')", Guid.NewGuid)

        Botao("pic_Enviar_Click")

        Assert.Equal("Astra", PC("SELECT ve_Modelo FROM Veiculos WHERE ve_Cod = @p0", Veiculo))
        Assert.Equal(New Date(2024, 3, 5), CDate(PC("SELECT ve_Data FROM Veiculos WHERE ve_Cod = @p0", Veiculo)))
        Assert.Equal(40.0F, CSng(PC("SELECT ab_Litros FROM Abastecimentos WHERE ab_Veiculo = @p0", Veiculo)))
        Assert.Equal("Porto", PC("SELECT de_Viagem FROM Deslocacoes WHERE de_Veiculo = @p0", Veiculo))
        ' Only "Astra" arrives, so the vehicle marked del=1 was not sent.
        Assert.Equal(1, CInt(PC("SELECT COUNT(*) FROM Veiculos")))
        Assert.Equal(0, CInt(PC("SELECT COUNT(*) FROM Aux_TipInterv")))
        ' On the Pocket PC the deleted vehicle is gone and no row keeps ins=1, so a send purges
        ' deletions and clears the new-record flags.
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(*) FROM Veiculos WHERE ve_Cod = ? OR ins = 1", Apagado)))
    End Sub

    <Fact>
    Public Sub ReceberPoeNoPocketPCOsRegistosDoPC()
        Dim SoNoPPC As Guid = Guid.NewGuid, DoPC As Guid = Guid.NewGuid
        NovoVeiculo(SoNoPPC, "Astra")
        ' The vehicle is sent first so that the PC has it, then the PC drops it and gains "Punto"
        ' of its own.
        Botao("pic_Enviar_Click")
        PC("INSERT INTO Veiculos (ve_Cod, ve_Marca, ve_Matricula, ve_Modelo, ve_Combust, ve_KmIni, ve_MiIni, ins) VALUES (@p0, 'Fiat', '11-BB-11', 'Punto', @p1, 5, 3, 1)", DoPC, New Guid(Combustivel))
        PC("DELETE FROM Veiculos WHERE ve_Cod = @p0", SoNoPPC)

        Botao("pic_Receber_Click")

        ' After receiving, the Pocket PC holds only the PC's row, and it is not flagged as new.
        Assert.Equal("Punto", Escalar("SELECT ve_Modelo FROM Veiculos WHERE ins = 0"))
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(*) FROM Veiculos")))
    End Sub

    <Fact>
    Public Sub SincronizarTrocaAsAlteracoesEOConflitoSegueOSentido()
        Dim DoPPC As Guid = Guid.NewGuid, DoPC As Guid = Guid.NewGuid, Ambos As Guid = Guid.NewGuid
        NovoVeiculo(DoPPC, "Astra")
        NovoVeiculo(DoPC, "Corsa")
        NovoVeiculo(Ambos, "Vectra")
        Botao("pic_Enviar_Click")
        ' DoPPC changes only here, DoPC only on the PC, and Ambos on both sides, which is the
        ' conflict.
        Executar("UPDATE Veiculos SET ve_Modelo = 'Astra PPC', upd = 1 WHERE ve_Cod = ?", DoPPC)
        PC("UPDATE Veiculos SET ve_Modelo = 'Corsa PC', upd = 1 WHERE ve_Cod = @p0", DoPC)
        Executar("UPDATE Veiculos SET ve_Modelo = 'PPC', upd = 1 WHERE ve_Cod = ?", Ambos)
        PC("UPDATE Veiculos SET ve_Modelo = 'PC', upd = 1 WHERE ve_Cod = @p0", Ambos)

        ' "->": ganha o Pocket PC
        Botao("pic_Sync_Click", 0)
        Assert.Equal("Astra PPC", PC("SELECT ve_Modelo FROM Veiculos WHERE ve_Cod = @p0", DoPPC))
        Assert.Equal("Corsa PC", Escalar("SELECT ve_Modelo FROM Veiculos WHERE ve_Cod = ?", DoPC))
        Assert.Equal("PPC", PC("SELECT ve_Modelo FROM Veiculos WHERE ve_Cod = @p0", Ambos))
        ' A sync clears the upd flags on both sides, so the same changes are not exchanged again.
        Assert.Equal(0, CInt(Escalar("SELECT COUNT(*) FROM Veiculos WHERE upd = 1")))
        Assert.Equal(0, CInt(PC("SELECT COUNT(*) FROM Veiculos WHERE upd = 1")))

        ' "<-": ganha o PC, também contra um registo apagado no Pocket PC
        Executar("UPDATE Veiculos SET del = 1 WHERE ve_Cod = ?", Ambos)
        PC("UPDATE Veiculos SET ve_Modelo = 'PC', upd = 1 WHERE ve_Cod = @p0", Ambos)
        Botao("pic_Sync_Click", 1)
        Assert.Equal("PC", Escalar("SELECT ve_Modelo FROM Veiculos WHERE del = 0 AND ve_Cod = ?", Ambos))
    End Sub

    <Fact>
    Public Sub SincronizarApagaDeVezOsRegistosMarcadosEOsQueDelesDependem()
        Dim Fica As Guid = Guid.NewGuid, Apagado As Guid = Guid.NewGuid, ViagemApagada As Guid = Guid.NewGuid
        NovoVeiculo(Fica, "Astra")
        NovoVeiculo(Apagado, "Corsa")
        ' Each trip gets one expense with the trip's name as its description, so the surviving
        ' expense shows which trip survived.
        For Each Viagem As Object() In New Object()() {New Object() {ViagemApagada, Fica, "Apagada"}, New Object() {Guid.NewGuid, Fica, "Fica"}, New Object() {Guid.NewGuid, Apagado, "Do apagado"}}
            Executar("INSERT INTO Deslocacoes (de_Cod, de_Veiculo, de_Viagem, de_DataIni, de_KmIni, de_MilesIni, de_KmFim, de_MilesFim, ins) VALUES (?, ?, ?, ?, 600, 373, 900, 559, 1)", Viagem(0), Viagem(1), Viagem(2), New Date(2024, 3, 7))
            Executar("INSERT INTO Despesas (desp_Cod, desp_Desloc, desp_Tipo, desp_Descricao, desp_Data, desp_Valor, ins) VALUES (?, ?, 0, ?, ?, 3.5, 1)", Guid.NewGuid, Viagem(0), Viagem(2), New Date(2024, 3, 7))
        Next
        ' The first sync puts every record on both sides, so the purge below must act on both
        ' databases.
        Botao("pic_Sync_Click")
        ' Os ecrãs marcam só a viagem e o veículo apagados, não as despesas e viagens que deles dependem
        Executar("UPDATE Deslocacoes SET del=1, upd=0, ins=0 WHERE de_Cod = ?", ViagemApagada)
        Executar("UPDATE Veiculos SET del=1, upd=0, ins=0 WHERE ve_Cod = ?", Apagado)

        Botao("pic_Sync_Click")

        ' The same counts are checked on the PC and on the Pocket PC: the deleted trip's expense
        ' and the deleted vehicle's trip and expense are all gone.
        For Each Lado As Func(Of String, Object) In New Func(Of String, Object)() {Function(s) PC(s), Function(s) Escalar(s)}
            Assert.Equal(1, CInt(Lado("SELECT COUNT(*) FROM Veiculos")))
            Assert.Equal(1, CInt(Lado("SELECT COUNT(*) FROM Deslocacoes")))
            Assert.Equal(1, CInt(Lado("SELECT COUNT(*) FROM Despesas")))
            Assert.Equal("Fica", Lado("SELECT desp_Descricao FROM Despesas"))
        Next
    End Sub

    <Fact>
    Public Sub ApagarDeixaSoOsRegistosPorOmissao()
        NovoVeiculo(Guid.NewGuid, "Astra")
        Botao("pic_Enviar_Click")

        ' The PC is cleared first, then the Pocket PC, each with its two confirmations.
        Botao("pic_LimparPC_Click")
        Botao("pic_LimparPPC_Click")

        For Each Lado As Func(Of String, Object) In New Func(Of String, Object)() {Function(s) PC(s), Function(s) Escalar(s)}
            Assert.Equal(0, CInt(Lado("SELECT COUNT(*) FROM Veiculos")))
            ' After clearing, each side keeps five Aux_Combustivel rows and one Actualizacoes row
            ' and no vehicles.
            Assert.Equal(5, CInt(Lado("SELECT COUNT(*) FROM Aux_Combustivel")))
            Assert.Equal(1, CInt(Lado("SELECT COUNT(*) FROM Actualizacoes")))
        Next
    End Sub

    <Fact>
    Public Sub ServidorQueDeixaDeResponderMostraOErroENadaSeDaPorEnviado()
        NovoVeiculo(Guid.NewGuid, "Astra")
        ' The appended Connect Timeout = 3 comes after the 30 in LigacaoPC, and SqlClient uses the
        ' last value given, so the failure comes quickly once the server has stopped.
        RenvotiaDB = New SqlConnection(LigacaoPC() & " Connect Timeout = 3;")
        Servidor.Stop()

        ' Concluido False expects the screen to stay open after the error; Botao then closes it.
        Botao("pic_Enviar_Click", 0, False)

        ' A new F_Sync is built only to read its resource text for the error.
        Assert.Contains(New F_Sync().LoadResLocal.GetString("en_Erro"), Mensagens(Mensagens.Count - 1))
        ' The vehicle keeps ins=1, so the failed send left it to be sent again.
        Assert.Equal(1, CInt(Escalar("SELECT COUNT(*) FROM Veiculos WHERE ins = 1")))
    End Sub

    <Fact>
    Public Sub LigacaoRecusaBaseDeDadosDesconhecidaEDepoisAvisaQueLigou()
        Dim Ecra As New F_Sincronizacao
        Ecra.Show()
        Ecra.txb_Servidor.Text = "127.0.0.1," & Servidor.Port
        Ecra.txb_BaseDados.Text = "Nao_Existe"
        ' Enviar liga sem mostrar o êxito; a base de dados desconhecida é recusada
        Responder(MsgBoxResult.Yes, MsgBoxResult.Yes)
        Chamar(Ecra, "pic_Enviar_Click", Nothing, Nothing)
        ' Messages 0 and 1 are the two confirmations, so message 2 is the error, which starts with
        ' the server's error number.
        Assert.Contains("4060 - " & Ecra.LoadResLocal.GetString("en_ErroBD"), Mensagens(2))
        ' A failed connection is not kept in the shared RenvotiaDB.
        Assert.Null(RenvotiaDB)

        ' Com o nome corrigido, o teste da ligação volta a dizer que ligou
        Ecra.txb_BaseDados.Text = SqlServerStandIn.DefaultDatabase
        Chamar(Ecra, "bt_Connect_Click", Nothing, Nothing)
        Assert.Equal(Ecra.LoadResLocal.GetString("en_LigacaoOk"), Mensagens(3))
        ' Um novo teste fecha a ligação do anterior
        Dim Anterior As SqlConnection = RenvotiaDB
        Chamar(Ecra, "bt_Connect_Click", Nothing, Nothing)
        ' The connection from the earlier test is closed once a new test replaces it in
        ' RenvotiaDB.
        Assert.Equal(ConnectionState.Closed, Anterior.State)
        Ecra.Close()
    End Sub

End Class
