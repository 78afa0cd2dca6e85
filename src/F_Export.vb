' Exports the vehicle, fuelling, trip, service and expense tables of a SQL Server CE database to
' delimited text files in the device's Personal folder, driven by a step-by-step wizard form.
' MoveWizard switches panels and buttons by step number and records the step in PassoActual, and
' the Next, Previous and Export buttons all go through it. Step 4 calls PreExportar, which turns
' the chosen format, delimiter and separator into the strFormato, strLimitador and strSeparador
' fields and, for every ticked table, builds a SELECT and a COUNT query and passes them to
' Exportar. Exportar writes one file per table and adds its name to the success or error list, and
' PreExportar then moves the wizard to step 5 to show those lists.
Option Strict Off
Option Explicit On 

Imports System.Math
Imports System.Text
Imports System.Data.SqlServerCe
Imports System.IO

Public Class F_Export
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resource set for this form's own texts; every lookup key is the current AppIdioma prefix
    ''' followed by a suffix such as "_Titulo0".
    ''' </summary>
    Public LoadResLocal As System.Resources.ResourceManager


    ''' <summary>
    ''' The stream and writer are fields, not locals, so each Exportar call replaces them and its
    ''' Finally block closes the pair it opened.
    ''' </summary>
    Private ExportFileW As FileStream                ' Para escrever para o ficheiro
    Private ExportSTW As StreamWriter

    ''' <summary>
    ''' Newline-separated lists of exported and failed file names; PreExportar clears them at the
    ''' start of each run and Exportar appends to them.
    ''' </summary>
    Private strComSucesso As String
    Private strComErro As String
    ''' <summary>
    ''' Current wizard step, 0 to 5; MoveWizard writes it only at its end, so a step that fails
    ''' validation leaves it unchanged.
    ''' </summary>
    Private PassoActual As Int16

    Private arrDados(3, 2) As String

    ''' <summary>
    ''' Export settings that PreExportar fills and Exportar reads for each line and file name:
    ''' strData is the optional "_dd_MM_yyyy" suffix, strLimitador wraps text values and
    ''' strSeparador follows every field.
    ''' </summary>
    Private strData As String = ""
    Private strLimitador As String = ""
    Private strFormato As String = ""
    Private strSeparador As String = ""

#Region " Código gerado pelo Windows Form Designer "

    Public Sub New()
        MyBase.New()

        'Chamada necessária ao Windows Form Designer.
        InitializeComponent()

        ' Created after InitializeComponent; FormIdiomas and every later caption and message
        ' lookup depend on it.
        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_ExportRes", Me.GetType().Module.Assembly)

    End Sub

#End Region

#Region "Inicialização do Form"

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Opening shows the welcome step only; the combo boxes are filled by IniForm, not here.
        MoveWizard(0)
    End Sub

#End Region

    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    ''' <summary>
    ''' Fills the unit and format combos and applies the translated captions. It has to run before
    ''' the wizard reaches the export step, because PreExportar reads these SelectedIndex values.
    ''' The unit combos start from the App_Km and App_Ltr settings. Always returns True.
    ''' </summary>
    Public Function IniForm() As Boolean

        FormIdiomas()

        ' Index 0 is kilometres and index 1 miles; PreExportar picks the Km or Miles columns of
        ' each table by this index.
        cmb_Odometro.Items.Add(M_Principal.LoadResGeral.GetString("Km"))
        cmb_Odometro.Items.Add(M_Principal.LoadResGeral.GetString("Mi"))

        If M_Principal.App_Km Then
            cmb_Odometro.SelectedIndex = 0
        Else
            cmb_Odometro.SelectedIndex = 1
        End If


        ' Index 0 selects the litre columns (ab_Litros, ab_CustoL, ab_ValorL), index 1 the gallon
        ' columns.
        cmb_Quant.Items.Add(M_Principal.LoadResGeral.GetString("Ltr"))
        cmb_Quant.Items.Add(M_Principal.LoadResGeral.GetString("Gal"))

        If M_Principal.App_Ltr Then
            cmb_Quant.SelectedIndex = 0
        Else
            cmb_Quant.SelectedIndex = 1
        End If

        chk_AddData.Checked = True
        ' The "other" entry stays last in both the format and separator combos, because MoveWizard
        ' and the SelectedIndexChanged handlers detect it as Items.Count - 1.
        cmb_Formato.Items.Add(".csv")
        cmb_Formato.Items.Add(".txt")
        cmb_Formato.Items.Add(LoadResLocal.GetString(M_Principal.AppIdioma & "_Outro"))

        ' Item order must match the Select Case in PreExportar: 0 is a double quote, 1 a single
        ' quote, 2 none.
        cmb_Limitador.Items.Add("""")
        cmb_Limitador.Items.Add("'")
        cmb_Limitador.Items.Add(LoadResLocal.GetString(M_Principal.AppIdioma & "_Nenhum"))

        ' Order must match PreExportar: 0 ";", 1 ":", 2 space, 3 tab, 4 the text typed in
        ' txb_Separador.
        cmb_Separador.Items.Add(";")
        cmb_Separador.Items.Add(":")
        cmb_Separador.Items.Add(LoadResLocal.GetString(M_Principal.AppIdioma & "_Espaco"))
        cmb_Separador.Items.Add("Tab")
        cmb_Separador.Items.Add(LoadResLocal.GetString(M_Principal.AppIdioma & "_Outro"))

        ' Setting index 0 fires cmb_Formato_SelectedIndexChanged, which locks the delimiter and
        ' separator combos for .csv.
        cmb_Formato.SelectedIndex = 0
        cmb_Limitador.SelectedIndex = 0
        cmb_Separador.SelectedIndex = 0

        Return True

    End Function

    ''' <summary>
    ''' Captions come from LoadResGeral or this form's LoadResLocal, each keyed by the AppIdioma
    ''' prefix, so switching the language prefix changes every label.
    ''' </summary>
    Private Sub FormIdiomas()

        Me.Text = M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Export")

        chk_Veiculos.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculos")
        chk_Abastecimentos.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Abastec")
        chk_Desloc.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Desloc")
        chk_Revisoes.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Revisoes")
        chk_Despesas.Text = M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Despesas")
        chk_AddData.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_AddData")

        bt_Prev.Text = "< " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Anterior")
        bt_Next.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Seguinte") & " >"
        bt_Cancelar.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Cancelar")
        bt_Fechar.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Fechar")
        bt_Terminar.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Exportar")

        lbl_Dados.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Dados")
        lbl_Unidades.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Units")
        lbl_Formato.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Format")
        lbl_Separador.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Sep")
        lbl_Limitador.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Lim")

    End Sub

    ''' <summary>
    ''' Shows the panels and buttons of one wizard step and then stores the step in PassoActual.
    ''' Steps 2 and 3 first check the page being left and Exit Sub on failure, so both the visible
    ''' page and PassoActual stay where they were. Step 4 runs the whole export synchronously
    ''' through PreExportar, which itself advances to step 5.
    ''' </summary>
    Private Sub MoveWizard(ByVal Passo As Int16)

        Select Case Passo
            Case 0
                pnl_Mensagens.Visible = True
                pnl_Parametros.Visible = False
                pnl_Formatos.Visible = False
                PBar.Visible = False

                bt_Next.Enabled = True
                bt_Prev.Enabled = False
                bt_Next.Visible = True
                bt_Terminar.Visible = False
                bt_Fechar.Visible = False

                lbl_Titulo.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Titulo0")
                lbl_Info.Text = M_FuncoesGerais.SubstituirTexto(LoadResLocal.GetString(M_Principal.AppIdioma & "_TextoInicial"), vbNewLine)

            Case 1
                pnl_Mensagens.Visible = False
                pnl_Parametros.Visible = True
                pnl_Formatos.Visible = False

                bt_Next.Enabled = True
                bt_Prev.Enabled = True
                bt_Next.Visible = True
                bt_Terminar.Visible = False
                bt_Fechar.Visible = False

                lbl_Titulo.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Titulo1")
            Case 2

                ' Moving from the table page to the format page needs at least one ticked table.
                If chk_Abastecimentos.Checked = False And chk_Desloc.Checked = False _
                    And chk_Revisoes.Checked = False And chk_Veiculos.Checked = False And chk_Despesas.Checked = False Then
                    MsgBox(LoadResLocal.GetString(M_Principal.AppIdioma & "_SemSelect"), MsgBoxStyle.Information)
                    Exit Sub
                End If

                pnl_Mensagens.Visible = False
                pnl_Parametros.Visible = False
                pnl_Formatos.Visible = True

                bt_Next.Enabled = True
                bt_Prev.Enabled = True
                bt_Next.Visible = True
                bt_Terminar.Visible = False
                bt_Fechar.Visible = False

                lbl_Titulo.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Titulo2")
            Case 3
                ' An "other" separator or extension needs text in its text box; because of Trim, a
                ' box holding only spaces counts as empty.
                If cmb_Separador.SelectedIndex = cmb_Separador.Items.Count - 1 And txb_Separador.Text.Trim = "" Then
                    MsgBox(LoadResLocal.GetString(M_Principal.AppIdioma & "_SelectSep"), MsgBoxStyle.Information)
                    Exit Sub
                End If
                If cmb_Formato.SelectedIndex = cmb_Formato.Items.Count - 1 And txb_Formato.Text.Trim = "" Then
                    MsgBox(LoadResLocal.GetString(M_Principal.AppIdioma & "_SelectFormat"), MsgBoxStyle.Information)
                    Exit Sub
                End If
                pnl_Mensagens.Visible = True
                pnl_Parametros.Visible = False
                pnl_Formatos.Visible = False
                PBar.Visible = False

                ' On the confirmation page, Next is hidden and the Export button (bt_Terminar)
                ' takes its place; that button calls MoveWizard(4) directly.
                bt_Next.Enabled = False
                bt_Prev.Enabled = True
                bt_Next.Visible = False
                bt_Terminar.Visible = True
                bt_Fechar.Visible = False

                lbl_Titulo.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Titulo3")
                lbl_Info.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_MsgFinal")

            Case 4

                pnl_Mensagens.Visible = True
                pnl_Parametros.Visible = False
                pnl_Formatos.Visible = False
                PBar.Visible = True

                bt_Next.Enabled = False
                bt_Prev.Enabled = False
                bt_Next.Visible = False
                bt_Terminar.Visible = True
                ' Buttons are disabled while the export runs, because PreExportar holds the UI
                ' thread until all files are written and only Application.DoEvents in Exportar
                ' lets events through.
                bt_Terminar.Enabled = False
                bt_Fechar.Visible = False

                lbl_Titulo.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Titulo4")

                ' Returns only after every ticked table has been exported and the wizard has
                ' already moved to step 5.
                PreExportar()

            Case 5
                pnl_Mensagens.Visible = True
                pnl_Parametros.Visible = False
                PBar.Visible = False

                bt_Next.Enabled = False
                bt_Prev.Enabled = False
                ' Final step: only Close stays usable, and Cancel is disabled since the files are
                ' already written.
                bt_Cancelar.Enabled = False
                bt_Next.Visible = False
                bt_Terminar.Visible = False
                bt_Fechar.Visible = True


                lbl_Titulo.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Titulo5")

        End Select

        PassoActual = Passo
    End Sub

    ''' <summary>
    ''' Shows the extension box for the last, "other" entry and clears it for any other entry.
    ''' Picking .csv (index 0) forces the double-quote delimiter and disables both the delimiter and
    ''' separator combos, since PreExportar fixes those values for .csv. Other formats reset the
    ''' separator to ";" and unlock both combos.
    ''' </summary>
    Private Sub cmb_Formato_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Formato.SelectedIndexChanged
        If cmb_Formato.SelectedIndex = cmb_Formato.Items.Count - 1 Then
            txb_Formato.Visible = True
            txb_Formato.Focus()
        Else
            txb_Formato.Visible = False
            txb_Formato.Text = ""
        End If

        ' Under Option Strict Off the string from SelectedIndex.ToString is converted back for the
        ' comparison with 0, so the test is true only for index 0.
        If cmb_Formato.SelectedIndex.ToString = 0 Then
            cmb_Limitador.SelectedIndex = 0
            cmb_Limitador.Enabled = False
            cmb_Separador.Enabled = False
        Else
            cmb_Separador.SelectedIndex = 0
            cmb_Limitador.Enabled = True
            cmb_Separador.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the format combo: the separator box is visible only for the last, "other"
    ''' entry and is cleared when another entry is chosen, so old text is not used.
    ''' </summary>
    Private Sub cmb_Separador_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Separador.SelectedIndexChanged
        If cmb_Separador.SelectedIndex = cmb_Separador.Items.Count - 1 Then
            txb_Separador.Visible = True
            txb_Separador.Focus()
        Else
            txb_Separador.Visible = False
            txb_Separador.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Exports each ticked table in the order vehicles, fuelling, trips, services, expenses, with
    ''' one Exportar call per table that gets a data query, the checkbox caption as file name and a
    ''' matching COUNT query. Between tables the progress bar is set to fixed marks (5, 10, 25, 50,
    ''' 65, 80, 95, 100), and Exportar adds 1 per row in between. At the end it writes the success
    ''' and error lists to lbl_Info and calls bt_Next_Click to reach step 5.
    ''' </summary>
    Private Function PreExportar() As Boolean
        Dim strAux As String
        Dim strAux2 As String
        Dim strQuery As String
        strComErro = ""
        strComSucesso = ""

        lbl_Info.Text = LoadResLocal.GetString(M_Principal.AppIdioma & "_Iniciar")
        PBar.Value = 5

        ' With the box ticked, each file name becomes the checkbox caption, then "_" and
        ' day_month_year, then the extension.
        If chk_AddData.Checked Then strData = "_" & Format(Today, "dd_MM_yyyy")

        ' For .csv the delimiter and separator are fixed here, and the If below skips the combo
        ' values; .txt and "other" take them from the combos. The "other" extension gets a leading
        ' dot, so typing "dat" gives ".dat".
        Select Case cmb_Formato.SelectedIndex
            Case 0
                strFormato = ".csv"
                strLimitador = """"
                strSeparador = ";"
            Case 1
                strFormato = ".txt"
            Case 2
                strFormato = "." & txb_Formato.Text.Trim
        End Select

        If cmb_Formato.SelectedIndex <> 0 Then
            Select Case cmb_Limitador.SelectedIndex
                Case 0
                    strLimitador = """"

                Case 1
                    strLimitador = "'"

                Case 2
                    strLimitador = ""

            End Select

            ' Case Else covers index 4, the "other" entry, and uses the trimmed text of
            ' txb_Separador.
            Select Case cmb_Separador.SelectedIndex
                Case 0
                    strSeparador = ";"
                Case 1
                    strSeparador = ":"
                Case 2
                    strSeparador = " "
                Case 3
                    strSeparador = vbTab
                Case Else
                    strSeparador = txb_Separador.Text.Trim
            End Select
        End If

        PBar.Value = 10

        ' Column aliases come from resource strings, so the header row of each file is in the
        ' current language.
        If chk_Veiculos.Checked = True Then

            ' Chooses the kilometre or mile columns for the odometer, service and oil values.
            If cmb_Odometro.SelectedIndex = 0 Then
                strAux = ", ve_Km AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Odometro") _
                            & ", ve_RevKm AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Revisoes") _
                            & ", ve_OleoKm AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Oleo")
            Else
                strAux = ", ve_Miles AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Odometro") _
                            & ", ve_RevMi AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Revisoes") _
                            & ", ve_OleoMi AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Oleo")
            End If



            ' AuxComb_Res comes from the joined Aux_Combustivel table so that Exportar can write
            ' ve_Combust as a localized fuel name; Exportar leaves AuxComb_Res itself out of the
            ' file.
            strQuery = "SELECT ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                & ", ve_Marca + ' ' + ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                & ", ve_Combust AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Combust") _
                & ", ROUND(ve_CustoIni,2) AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValCusto") _
                & " , ve_Mes AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValMes") _
                & ", ve_Ano AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValAno") _
                & ", ve_MesAq AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_MesAq") _
                & ", ve_AnoAq AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_AnoAq") _
                & strAux & ", AuxComb_Res FROM Veiculos INNER JOIN Aux_Combustivel ON Veiculos.ve_Combust = Aux_Combustivel.AuxComb_Cod " _
                & "WHERE Veiculos.del=0 ORDER BY ve_Marca, ve_Modelo"

            ' The COUNT query uses the same join and del=0 filter as the data query, so both cover
            ' the same rows.
            strAux2 = "SELECT COUNT(1) FROM Veiculos INNER JOIN Aux_Combustivel ON Veiculos.ve_Combust = Aux_Combustivel.AuxComb_Cod WHERE Veiculos.del=0"

            Exportar(strQuery, chk_Veiculos.Text, strAux2)

            PBar.Value = 25

        End If

        If chk_Abastecimentos.Checked = True Then


            ' Litre or gallon columns for quantity, cost and value, each rounded to 2 decimals.
            If cmb_Quant.SelectedIndex = 0 Then
                strAux = ", ROUND(ab_Litros,2) AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValQuant") _
                    & ", ROUND(ab_CustoL,2) AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValCusto") _
                    & ", ROUND(ab_ValorL,2) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Valor")
            Else
                strAux = ", ROUND(ab_Galoes,2) AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValQuant") _
                    & ", ROUND(ab_CustoG,2) AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValCusto") _
                    & ", ROUND(ab_ValorG,2) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Valor")
            End If

            If cmb_Odometro.SelectedIndex = 0 Then
                ' CONVERT style 3 gives the date as dd/mm/yy text; as an nvarchar it is written by
                ' Exportar as a delimited text value.
                strQuery = "SELECT ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                    & ", ve_Marca + ' ' + ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                    & ", CONVERT(nvarchar(12), ab_Data, 3) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Data") _
                    & ", ab_Km AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Odometro") _
                    & strAux _
                    & ", ab_DepCheio  AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_DepCheio") _
                    & " FROM Abastecimentos INNER JOIN Veiculos ON Abastecimentos.ab_Veiculo= Veiculos.ve_Cod WHERE Veiculos.del=0 AND Abastecimentos.del=0" _
                    & " ORDER BY ab_Veiculo, ab_Data DESC"
            Else
                strQuery = "SELECT ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                    & ", ve_Marca + ' ' + ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                    & ", CONVERT(nvarchar(12), ab_Data, 3) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Data") _
                    & ", ab_Miles AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Odometro") _
                    & strAux _
                    & ", ab_DepCheio  AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_DepCheio") _
                    & " FROM Abastecimentos INNER JOIN Veiculos ON Abastecimentos.ab_Veiculo= Veiculos.ve_Cod WHERE Veiculos.del=0 AND ABastecimentos.del=0" _
                    & " ORDER BY ab_Veiculo, ab_Data DESC"
            End If

            strAux2 = "SELECT COUNT(1) FROM Abastecimentos INNER JOIN Veiculos ON Abastecimentos.ab_Veiculo= Veiculos.ve_Cod WHERE Veiculos.del=0 AND Abastecimentos.del=0"

            Exportar(strQuery, chk_Abastecimentos.Text, strAux2)

            PBar.Value = 50

        End If

        If chk_Desloc.Checked = True Then

            ' Index 0 uses the kilometre start and end columns and any other index the mile
            ' columns; the query computes the distance as end minus start.
            Select Case cmb_Odometro.SelectedIndex
                Case 0
                    ' Style 3 gives dd/mm/yy dates and style 108 gives hh:mi:ss times, both as
                    ' text.
                    strQuery = "SELECT ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                        & ", ve_Marca + ' ' + ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                        & ", de_Viagem AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Viagem") _
                        & ", CONVERT(nvarchar(12), de_DataIni, 3) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_DataIni") _
                        & ", CONVERT(nvarchar(12), de_horasIni, 108) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_HorasIni") _
                        & ",  de_KmIni AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_OdomIni") _
                        & ", CONVERT(nvarchar(12), de_DataFim, 3) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_DataFim") _
                        & ", CONVERT(nvarchar(12), de_horasFim, 108) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_HorasFim") _
                        & ",  de_KmFim AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_OdomFim") _
                        & ", de_KmFim - de_KmIni AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Distancia") _
                        & ", de_Servico AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Servico") _
                        & ", de_Obs AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Nota") _
                        & " FROM Deslocacoes INNER JOIN Veiculos ON Deslocacoes.de_Veiculo = Veiculos.ve_Cod WHERE Veiculos.del=0 AND Deslocacoes.del=0" _
                        & " ORDER BY de_Veiculo, de_DataIni DESC"

                Case Else
                    strQuery = "SELECT ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                        & ", ve_Marca + ' ' + ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                        & ", de_Viagem AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Viagem") _
                        & ", CONVERT(nvarchar(12), de_DataIni, 3) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_DataIni") _
                        & ", CONVERT(nvarchar(12), de_horasIni, 108) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_HorasIni") _
                        & ", de_MilesIni AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_OdomIni") _
                        & ", CONVERT(nvarchar(12), de_DataFim, 3) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_DataFim") _
                        & ", CONVERT(nvarchar(12), de_horasFim, 108) AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_HorasFim") _
                        & ", de_MilesFim AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_OdomFim") _
                        & ", de_MilesFim - de_MilesIni AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Distancia") _
                        & ", de_Servico AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Servico") _
                        & ", de_Obs AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Nota") _
                        & " FROM Deslocacoes INNER JOIN Veiculos ON Deslocacoes.de_Veiculo = Veiculos.ve_Cod WHERE Veiculos.del=0 AND Deslocacoes.del=0" _
                        & " ORDER BY de_Veiculo, de_DataIni DESC"
            End Select

            strAux2 = "SELECT COUNT(1) FROM Deslocacoes INNER JOIN Veiculos ON Deslocacoes.de_Veiculo = Veiculos.ve_Cod " _
                & "WHERE Veiculos.del=0 AND Deslocacoes.del=0"

            Exportar(strQuery, chk_Desloc.Text, strAux2)

            PBar.Value = 65

        End If

        If chk_Revisoes.Checked = True Then

            ' Only the odometer column differs between the two units.
            If cmb_Odometro.SelectedIndex = 0 Then
                strAux = ", re_Km AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Odometro")
            Else
                strAux = ", re_Miles AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Odometro")
            End If


            strQuery = "SELECT ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                & ", ve_Marca + ' ' + ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                & ", CONVERT(nvarchar(12), re_Data, 3) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Data") _
                & ", re_Local AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Local") _
                & strAux _
                & ", ROUND(re_Custo,2) AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_ValCusto") _
                & ", re_Obs  AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Nota") _
                & " FROM Revisoes INNER JOIN Veiculos ON Revisoes.re_Veiculo = Veiculos.ve_Cod WHERE Veiculos.del=0 AND Revisoes.del=0" _
                & " ORDER BY re_Veiculo, re_Data DESC"

            strAux2 = "SELECT COUNT(1) FROM Revisoes INNER JOIN Veiculos ON Revisoes.re_Veiculo = Veiculos.ve_Cod WHERE Veiculos.del=0 AND Revisoes.del=0"

            Exportar(strQuery, chk_Revisoes.Text, strAux2)

            PBar.Value = 80
        End If

        If chk_Despesas.Checked Then

            ' Expenses reach their vehicle through their trip, so an expense is exported only if
            ' its trip and that trip's vehicle both have del 0. The desp_Tipo alias is the "_Tipo"
            ' resource, and Exportar matches that name to translate the stored code.
            strQuery = "SELECT Veiculos.ve_Matricula AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Matricula") _
                & ", Veiculos.ve_Marca + ' ' + Veiculos.ve_Modelo AS " & LoadResLocal.GetString(M_Principal.AppIdioma & "_Veiculo") _
                & ", Deslocacoes.de_Viagem AS " & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Viagem") _
                & ", CONVERT(nvarchar(12), desp_Data, 3) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Data") _
                & ", Despesas.desp_Tipo AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Tipo") _
                & ", Despesas.desp_Descricao AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Descricao") _
                & ", ROUND(Despesas.desp_Valor,2) AS " & M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Valor") _
                & " FROM Despesas INNER JOIN Deslocacoes ON Despesas.desp_Desloc = Deslocacoes.de_Cod" _
                & " INNER JOIN Veiculos ON Deslocacoes.de_Veiculo = Veiculos.ve_Cod" _
                & " WHERE Despesas.Del = 0 AND Deslocacoes.Del = 0 AND Veiculos.Del = 0"

            strAux2 = "SELECT COUNT(1) FROM Despesas INNER JOIN Deslocacoes ON Despesas.desp_Desloc = Deslocacoes.de_Cod" _
                & " INNER JOIN Veiculos ON Deslocacoes.de_Veiculo = Veiculos.ve_Cod" _
                & " WHERE Veiculos.del=0 AND Deslocacoes.del=0 AND Despesas.del=0"

            Exportar(strQuery, chk_Despesas.Text, strAux2)

            PBar.Value = 95
        End If

        ' Set to 100 whatever value the per-row increments reached.
        PBar.Value = 100
        lbl_Info.Text = ""
        ' The error list is added after the success text, so both appear when only some tables
        ' fail.
        If strComSucesso.Trim <> "" Then lbl_Info.Text = M_FuncoesGerais.SubstituirTexto(LoadResLocal.GetString(M_Principal.AppIdioma & "_FimComSucesso"), vbNewLine, strComSucesso)
        If strComErro.Trim <> "" Then lbl_Info.Text &= vbNewLine & M_FuncoesGerais.SubstituirTexto(LoadResLocal.GetString(M_Principal.AppIdioma & "_FimSemSucesso"), vbNewLine, strComErro)

        ' PreExportar runs inside MoveWizard(4) before that call stores the step, so PassoActual
        ' is set here to make bt_Next_Click go to step 5.
        PassoActual = 4

        bt_Next_Click(Nothing, Nothing)

    End Function


    ''' <summary>
    ''' Exports one query to one file in the Personal folder, named FileName &amp; strData &amp;
    ''' strFormato, and replaces any existing file of that name. The row count comes from
    ''' strSelectCount on the shared RenvotiaDBCE connection, while the data is read through a
    ''' separate connection built from its connection string. Returns True once all rows are
    ''' written. On any exception it returns False, adds the file name to strComErro and shows the
    ''' error, and Finally closes the writer, stream, reader and connection in every case.
    ''' </summary>
    Private Function Exportar(ByVal strSelect As String, ByVal FileName As String, ByVal strSelectCount As String) As Boolean

        Dim strConstring As String
        Dim strPassword As String
        Dim blnFirstTime As Boolean
        Dim ConexaoDB_CE As SqlCeConnection
        Dim Resultado_CE As SqlCeDataReader
        Dim cmd_CE As SqlCeCommand
        Dim strColunas As String
        Dim strLinha As String
        Dim intLoop As Integer
        Dim cmd_CE_Aux As SqlCeCommand
        Dim intTotal As Integer

        Dim intCol As Int16 = 0

        ' False until the first row is written; the header is collected only during that row.
        blnFirstTime = False

        strConstring = M_Principal.RenvotiaDBCE.ConnectionString
        strPassword = "Password = "

        ' The password part of the connection string comes from M_FuncoesGerais.EncDec and is
        ' appended after "Password = ".
        ConexaoDB_CE = New SqlCeConnection(strConstring & strPassword & M_FuncoesGerais.EncDec("", -1).Trim)

        cmd_CE = New SqlCeCommand(strSelect, ConexaoDB_CE)

        Try

            lbl_Info.Text = vbNewLine & vbNewLine & LoadResLocal.GetString(M_Principal.AppIdioma & "_Exportar") & " " & FileName & " ..."
            ' Refresh repaints the label before the blocking queries start.
            Refresh()

            cmd_CE_Aux = New SqlCeCommand(strSelectCount, M_Principal.RenvotiaDBCE)

            ' The shared connection is opened only if it is closed, and is closed again right
            ' after the count.
            If M_Principal.RenvotiaDBCE.State = ConnectionState.Closed Then M_Principal.RenvotiaDBCE.Open()

            intTotal = CType(cmd_CE_Aux.ExecuteScalar, Integer)

            M_Principal.RenvotiaDBCE.Close()

            ' Deleting first means OpenOrCreate always starts from an empty file, so no bytes from
            ' a longer earlier export remain at its end.
            If File.Exists(OpenNETCF.WinAPI.Core.GetSystemFolderPath(OpenNETCF.WinAPI.Core.SystemFolders.Personal) & "\" & FileName & strData & strFormato) Then
                File.Delete(OpenNETCF.WinAPI.Core.GetSystemFolderPath(OpenNETCF.WinAPI.Core.SystemFolders.Personal) & "\" & FileName & strData & strFormato)
            End If

            ExportFileW = New FileStream(OpenNETCF.WinAPI.Core.GetSystemFolderPath(OpenNETCF.WinAPI.Core.SystemFolders.Personal) & "\" & FileName & strData & strFormato, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            ' Encoding.Default writes the text in the system's default ANSI code page.
            ExportSTW = New StreamWriter(ExportFileW, System.Text.Encoding.Default)

            ConexaoDB_CE.Open()

            Resultado_CE = cmd_CE.ExecuteReader()

            ' Each row becomes one line; if the query returns no rows, the file is left empty,
            ' without a header.
            Do While Resultado_CE.Read()

                intLoop += 1
                For intCol = 0 To Resultado_CE.FieldCount - 1

                    ' AuxComb_Res serves only as a lookup value for the fuel column and is never
                    ' written.
                    If Resultado_CE.GetName(intCol).ToUpper <> "AUXCOMB_RES" Then
                        ' Header names get the same trailing separator as the values, so header
                        ' and data columns line up.
                        If blnFirstTime = False Then strColunas = strColunas & Resultado_CE.GetName(intCol) & strSeparador

                        ' The expense type is matched by its column alias against the "_Tipo"
                        ' resource before any type test. It is written as the LoadResGeral string
                        ' whose key is "despesa" followed by the stored value.
                        If Resultado_CE.GetName(intCol).ToUpper = M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Tipo").ToUpper Then
                            strLinha = strLinha & M_Principal.LoadResGeral.GetString("despesa" & Resultado_CE(intCol).ToString) & strSeparador

                        ElseIf InStr(UCase(Resultado_CE.GetDataTypeName(intCol)), "VARCHAR") <> 0 Then
                            ' A delimiter inside the text is doubled, so the value stays one field.
                            strLinha = strLinha & strLimitador & Replace(M_FuncoesGerais.CNull(Resultado_CE(intCol), " "), strLimitador, strLimitador & strLimitador) & strLimitador & strSeparador

                        ElseIf InStr(UCase(Resultado_CE.GetDataTypeName(intCol)), "BIT") <> 0 Then
                            ' Yes/no columns become "[x]" for True and a single space for False or
                            ' null.
                            strLinha = strLinha & Replace(Replace(M_FuncoesGerais.CNull(Resultado_CE(intCol).ToString, "False"), "True", "[x]"), "False", " ") & strSeparador

                        ElseIf InStr(UCase(Resultado_CE.GetDataTypeName(intCol)), "DATE") <> 0 Then
                            ' Native date columns are written with the runtime's default ToString
                            ' format and without delimiters.
                            strLinha = strLinha & Resultado_CE(intCol).ToString & strSeparador

                        Else
                            ' A column whose type name contains UNIQUE is written as a fuel name
                            ' chosen by the row's AuxComb_Res value; a value outside the five
                            ' listed fuels adds nothing, not even a separator.
                            If InStr(UCase(Resultado_CE.GetDataTypeName(intCol)), "UNIQUE") <> 0 Then
                                Select Case CInt(Resultado_CE("AuxComb_Res"))
                                    Case Aux_Combustiveis.Super
                                        strLinha = strLinha & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Super") & strSeparador
                                    Case Aux_Combustiveis.c95
                                        strLinha = strLinha & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_95") & strSeparador
                                    Case Aux_Combustiveis.c98
                                        strLinha = strLinha & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_98") & strSeparador
                                    Case Aux_Combustiveis.Gasoleo
                                        strLinha = strLinha & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_Gasoleo") & strSeparador
                                    Case Aux_Combustiveis.GPL
                                        strLinha = strLinha & M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_GPL") & strSeparador
                                End Select
                            Else
                                ' Any other value is written without delimiters, with 0 in place
                                ' of null.
                                strLinha = strLinha & M_FuncoesGerais.CNull(Resultado_CE(intCol), 0) & strSeparador
                            End If
                        End If
                    End If
                Next intCol

                ' The header is written only once the first row's fields are done, because the
                ' column names are collected from the reader during that row.
                If blnFirstTime = False Then
                    ExportSTW.WriteLine(strColunas)
                    blnFirstTime = True
                End If

                ' Each line keeps the separator after its last field; for example, with ";" and
                ' double quotes, a text value A and a number 5 give "A";5;.
                ExportSTW.WriteLine(strLinha)
                strLinha = ""

                ' Going past the progress bar maximum throws an exception, which is ignored so the
                ' export continues.
                Try
                    PBar.Value += 1
                Catch ex As Exception

                End Try

                ' Lets the form repaint and the progress bar update during long exports.
                Application.DoEvents()
            Loop
            ' Reached only after the last row; the file name is listed with a leading "  - " under
            ' the success message.
            strComSucesso = strComSucesso & vbNewLine & "  - " & FileName & strData & strFormato
            blnFirstTime = False
            strColunas = ""
            strLinha = ""
            intLoop = 0
            Exportar = True
        Catch ex As SqlCeException
            Exportar = False
            strComErro = strComErro & vbNewLine & vbTab & FileName & strData & strFormato
            ' A SqlCeException is reported with its NativeError code, any other exception with
            ' Err.Number.
            MsgBox(ex.NativeError & " - " & ex.Message, MsgBoxStyle.Critical)
        Catch ex As Exception
            Exportar = False
            strComErro = strComErro & vbNewLine & vbTab & FileName & strData & strFormato & vbNewLine

            MsgBox(Err.Number & " - " & ex.Message, MsgBoxStyle.Critical)
        Finally
            ' The checks cover failures before the writer or reader were created; ConexaoDB_CE is
            ' created before the Try, so it is closed without a check.
            If Not ExportSTW Is Nothing Then ExportSTW.Close()
            If Not ExportFileW Is Nothing Then ExportFileW.Close()
            If Not Resultado_CE Is Nothing Then Resultado_CE.Close()
            ConexaoDB_CE.Close()
        End Try
    End Function

    ''' <summary>
    ''' Next and Previous move one step from PassoActual, and MoveWizard's checks may refuse the
    ''' move.
    ''' </summary>
    Private Sub bt_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Next.Click
        MoveWizard(PassoActual + 1)
    End Sub

    Private Sub bt_Prev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Prev.Click
        MoveWizard(PassoActual - 1)
    End Sub

    ''' <summary>
    ''' The Export button goes straight to step 4, which starts the export.
    ''' </summary>
    Private Sub bt_Exportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Terminar.Click
        MoveWizard(4)
    End Sub

    Private Sub bt_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Cancelar.Click
        ' Closing asks for confirmation first; answering No leaves the wizard open at its current
        ' step.
        If MsgBox(LoadResLocal.GetString(M_Principal.AppIdioma & "_MsgCancelar"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then Me.Close()
    End Sub

    Private Sub bt_Fechar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Fechar.Click
        Me.Close()
    End Sub

#Region "InputPAnel"


    '----------------------------------------------------------------------
    '   PROCEDIMENTO:   txb_GotFocus
    '   FUNÇÃO:         Quando  o objecto  ganha  o Focus
    '   EM:             07-12-2004
    '----------------------------------------------------------------------
    Private Sub txb_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txb_Separador.GotFocus, txb_Formato.GotFocus

        ' Shows the soft input panel while the custom separator or extension box has focus; error
        ' number 5 is ignored and any other error is shown.
        Try
            InputPanel1.Enabled = True
        Catch ex As Exception
            If Err.Number <> 5 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly)
            End If
        End Try

    End Sub


    '----------------------------------------------------------------------
    '   PROCEDIMENTO:   txb_LostFocus
    '   FUNÇÃO:         Quando  o objecto  perde o Focus
    '   EM:             07-12-2004
    '----------------------------------------------------------------------
    Private Sub txb_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txb_Separador.LostFocus, txb_Formato.LostFocus

        ' Hides the soft input panel when either box loses focus, with the same handling of error
        ' number 5.
        Try
            InputPanel1.Enabled = False
        Catch ex As Exception
            If Err.Number <> 5 Then
                MsgBox(Err.Description, MsgBoxStyle.OkOnly)
            End If
        End Try

    End Sub
#End Region

End Class
