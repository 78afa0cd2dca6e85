' Records a vehicle's fuel fill-ups in a SQL Server CE database through the shared connection
' RenvotiaDBCE. The user picks a vehicle, then browses its fill-ups one at a time or in a grid,
' adds, edits, soft-deletes and searches them. Choosing a vehicle loads Dt_Main with that
' vehicle's non-deleted rows, newest first, fills Dt_Grid through CarregarGrid, and reads the
' vehicle's odometer. RegNum indexes Dt_Main and is the row that MostraRegistos shows, that the
' navigation buttons move and that saving and deleting act on. InfoAlt and RegNovo mark unsaved
' work, and every action that leaves the current record first goes through SavRegTest. Each
' reading is stored in both km and miles and in both litres and gallons, and App_Km and App_Ltr
' choose which unit the form shows and accepts.
Option Explicit On 

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlServerCe
Imports RenvotiaCF_Objs

''' <summary>
''' The form has two independent modes: ModoGrid switches between the single-record panel and the
''' grid, and EmPesq turns the record fields into query-by-example criteria.
''' </summary>
Public Class F_Abastec
    Inherits System.Windows.Forms.Form

#Region " ====================================== Vars ================================================== "

    ''' <summary>
    ''' Holds this form's own texts, such as the grid column aliases, the odometer messages and some
    ''' labels. LoadResGlobal and LoadResGeral are used alongside it for the shared texts. Every key
    ''' is prefixed with AppIdioma.
    ''' </summary>
    Public LoadResLocal As System.Resources.ResourceManager

    ''' <summary>
    ''' Paints dGrid's rows in alternating colours. It is kept in a field so it lives as long as the
    ''' form.
    ''' </summary>
    Dim handler As DataGridEvenOddHandler

    ''' <summary>
    ''' MainTableKeys is used both as a column name in SQL and as Dt_Main's primary key.
    ''' MainTableSort is appended to every query for Dt_Main and the grid, and SavInfo also parses
    ''' it into a DataView sort, so any change to its text affects that parsing.
    ''' </summary>
    Private Const MainTable As String = "Abastecimentos"
    Private MainTableKeys As String = "ab_Cod"
    Private MainTableSort As String = "ORDER BY ab_Data DESC"

    ''' <summary>
    ''' InfoAlt is True while the displayed values differ from the stored row. RegNovo is True while
    ''' a new entry is being typed and has not been inserted yet. RegNum is the zero-based index
    ''' into Dt_Main of the record on screen.
    ''' </summary>
    Private InfoAlt As Boolean = False, RegNovo As Boolean = False, RegNum As Integer = 0

    ''' <summary>
    ''' Dt_Main holds the full rows of the selected vehicle, or of the last search. Adp_Main's
    ''' SelectCommand is replaced on every vehicle change and search, so refills after a save or
    ''' delete keep the current set. strAdp_Main keeps the unfiltered query so that Pesquisar can
    ''' restore it.
    ''' </summary>
    Private Dt_Main As New DataTable
    Private Adp_Main As New SqlCeDataAdapter
    Private Bldr_Main As SqlCeCommandBuilder
    Private strAdp_Main As String

    Private txb_Focused As TextBox ' Flag para controlar qual a txb em que getfocus

    ''' <summary>
    ''' When True, the Closing handler cancels the close outright. SavRegTest resets it to False on
    ''' every answer.
    ''' </summary>
    Private Disparou As Boolean

    ' --------------------------------------------

    Private Dt_Grid As New DataTable
    ''' <summary>
    ''' Recreated by each CarregarGrid with localized column aliases, so it exists only after a
    ''' vehicle has been loaded. Saving and deleting reuse it to refill Dt_Grid.
    ''' </summary>
    Private Adp_Grid As SqlCeDataAdapter

    Private MostraReg As Boolean

    ''' <summary>
    ''' The vehicle's current odometer in the displayed unit, read from Veiculos when a vehicle is
    ''' chosen. It is the default reading for a new entry and is raised when a save records a higher
    ''' reading.
    ''' </summary>
    Dim Odometro As Double

    ''' <summary>
    ''' True while the grid panel is shown instead of the single-record panel.
    ''' </summary>
    Dim ModoGrid As Boolean

    ''' <summary>
    ''' EmPesq is True while the fields hold search criteria. Filtro is the " AND ..." clause of the
    ''' last successful search, or empty for no filter, and is passed to CarregarGrid so the grid
    ''' shows the same rows as Dt_Main.
    ''' </summary>
    Dim EmPesq As Boolean
    Dim Filtro As String

#End Region

#Region " =========================================== Funções de Suporte ===================================================== "

    ''' <summary>
    ''' InitializeComponent must run first, because ConfigToolbar and the date-picker swap below use
    ''' the designer's controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' The base name must match the embedded resource name for this form, or every LoadResLocal
        ' lookup fails.
        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_AbastecRes", Me.GetType().Module.Assembly)

        ConfigToolbar()

        ' The designer's label lbl_DataIni only marks the spot. The custom date picker takes its
        ' position, size and parent, and the label is then removed so only the picker remains.
        dtp_Data = New RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker
        dtp_Data.Location = lbl_DataIni.Location
        dtp_Data.Size = lbl_DataIni.Size
        lbl_DataIni.Parent.Controls.Add(dtp_Data)
        lbl_DataIni.Parent.Controls.Remove(lbl_DataIni)
        dtp_Data.Format = RenvotiaCF_Objs.Renvotia_DTPicker.DateTimePickerFormat.Long
    End Sub

    ''' <summary>
    ''' Prepares the form before any vehicle is chosen: it fills the fuel combo with localized
    ''' names, leaves the edit panel disabled and binds the grid.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim SqlReader As SqlCeDataReader
        Dim cmd As SqlCeCommand
        Dim Obj_C As C_CombosGUID

        ShowWaitCursor(True)

        BotoesVisible(True) ' Mostra os botões necessários à navegação inicial

        FormIdiomas() ' Associar os textos no local a cada língua

        ' -------------------- Carregamento da combo de combustíveis ------------------------------
        cmd = New SqlCeCommand("SELECT * FROM Aux_Combustivel ORDER BY AuxComb_Res", RenvotiaDBCE)


        ' The connection is shared across the form, so it is opened only when closed.
        If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
        SqlReader = cmd.ExecuteReader()
        cmb_Combustivel.Items.Clear()
        ' Each fuel row becomes a C_CombosGUID whose Codigo is the row's GUID key. Its Descricao
        ' is chosen from the numeric AuxComb_Res code, and a code outside the five cases still
        ' adds an item, just without a description set here.
        Do While SqlReader.Read()
            Obj_C = New C_CombosGUID
            Obj_C.Codigo = CType(SqlReader("AuxComb_Cod"), Guid)
            Select Case CInt(SqlReader("AuxComb_Res"))
                Case Aux_Combustiveis.Super
                    Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_Super")
                Case Aux_Combustiveis.c95
                    Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_95")
                Case Aux_Combustiveis.c98
                    Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_98")
                Case Aux_Combustiveis.Gasoleo
                    Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_Gasoleo")
                Case Aux_Combustiveis.GPL
                    Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_GPL")
            End Select
            cmb_Combustivel.Items.Add(Obj_C)
        Loop
        SqlReader.Close()
        ' No vehicle is selected yet, so the panel stays disabled until
        ' cmb_Veiculo_SelectedIndexChanged loads one.
        pnl_Alteravel.Enabled = False
        cmb_Veiculo.SelectedIndex = -1

        lbl_TotalReg.Text = ""
        lbl_Veiculo.Text = ""

        ' The grid is bound once. CarregarGrid and the save and delete paths keep clearing and
        ' refilling this same table, so the binding never needs redoing.
        dGrid.DataSource = Dt_Grid

        dGrid.HeaderForeColor = System.Drawing.Color.Black

        ' Even rows are shown in blue with white text, odd rows in white.
        handler = New DataGridEvenOddHandler(dGrid)

        handler.EvenRowColor = System.Drawing.Color.RoyalBlue
        handler.OddRowColor = System.Drawing.Color.White
        handler.EvenRowTextColor = System.Drawing.Color.White

        ' Search is only offered once a vehicle's records are loaded.
        bt_Pesquisar.Visible = False

        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Closing is allowed only when SavRegTest reports nothing left to do. If the user cancels the
    ''' prompt or the save fails, the close is cancelled and the form stays visible.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, _
                                ByVal e As System.ComponentModel.CancelEventArgs) _
                                Handles Me.Closing

        ' Cancels the close whenever Disparou is set, without asking about unsaved data.
        If Disparou = True Then  ' trata de uma ocorrencia anomala do forms.vb
            e.Cancel = True
            Return
        End If

        If SavRegTest() = False Then
            InfoAlt = False
            e.Cancel = False
        Else
            e.Cancel = True
            Me.Refresh()
            Me.Show()
        End If

    End Sub

#End Region

#Region " ==================================== Funções de Activação do Form =================================================== "

    ''' <summary>
    ''' RegNum 0 is the most recent fill-up, because Dt_Main is ordered by ab_Data descending. The
    ''' four navigation handlers share the same guards: a vehicle must be chosen, pending edits go
    ''' through SavRegTest, and an empty Dt_Main offers to start a new entry instead of moving.
    ''' </summary>
    Private Sub bt_MovFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ir para o primeiro registo

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If

        If SavRegTest() = False Then

            If Dt_Main.Rows.Count = 0 Then
                ' Answering No drops the vehicle selection. Setting cmb_Veiculo to -1 goes through
                ' its SelectedIndexChanged handler, which clears the fields and tables. Answering
                ' Yes starts a new entry.
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma + "_Zero"), Me.Text), _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    RenvotiaDBCE.Close()
                    bt_Pesquisar.Visible = False
                    cmb_Veiculo.SelectedIndex = -1
                    InfoAlt = False
                    Return
                Else
                    If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                    bt_Novo_Click(Nothing, Nothing)
                    Return
                End If
            End If

            ' The highlight of the previously current grid row is removed before RegNum changes.
            dGrid.UnSelect(RegNum) ' retira a selecção do ultimo registo

            RegNum = 0

            ' In grid mode, setting CurrentRowIndex raises dGrid_CurrentCellChanged, which moves
            ' RegNum and updates the counter. In form mode MostraRegistos copies the row into the
            ' fields.
            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If

        End If

    End Sub

    Private Sub bt_MovLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ir para o ultimo registo

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If


        If SavRegTest() = False Then

            If Dt_Main.Rows.Count = 0 Then
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma + "_Zero"), Me.Text), _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    RenvotiaDBCE.Close()
                    bt_Pesquisar.Visible = False
                    cmb_Veiculo.SelectedIndex = -1
                    InfoAlt = False
                    Return
                Else
                    If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                    bt_Novo_Click(Nothing, Nothing)
                    Return
                End If
            End If

            dGrid.UnSelect(RegNum)
            ' The last index is the oldest fill-up. With 8 rows, RegNum becomes 7.
            RegNum = Dt_Main.Rows.Count - 1 ' Vai para o ultimo registo
            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If

        End If

    End Sub

    Private Sub bt_MovNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ir para o proximo registo

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If


        If SavRegTest() = False Then

            If Dt_Main.Rows.Count = 0 Then
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma + "_Zero"), Me.Text), _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    RenvotiaDBCE.Close()
                    bt_Pesquisar.Visible = False
                    cmb_Veiculo.SelectedIndex = -1
                    InfoAlt = False
                    Return
                Else
                    If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                    bt_Novo_Click(Nothing, Nothing)
                    Return
                End If
            End If

            dGrid.UnSelect(RegNum)
            ' The index is clamped to the last row, so Next on the oldest record stays put. With 5
            ' rows and RegNum 4, it becomes 5 and is clamped back to 4.
            RegNum = RegNum + 1 ' Incremento do ponteiro
            If RegNum >= Dt_Main.Rows.Count - 1 Then RegNum = Dt_Main.Rows.Count - 1

            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If

        End If

    End Sub

    Private Sub bt_MovPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Ir para o registo anterior

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If

        If SavRegTest() = False Then

            If Dt_Main.Rows.Count = 0 Then
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma + "_Zero"), Me.Text), _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    RenvotiaDBCE.Close()
                    bt_Pesquisar.Visible = False
                    cmb_Veiculo.SelectedIndex = -1
                    InfoAlt = False

                    Return
                Else
                    If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                    bt_Novo_Click(Nothing, Nothing)
                    Return
                End If
            End If

            dGrid.UnSelect(RegNum)
            ' The index is clamped at 0, so Previous on the newest record stays on it.
            RegNum = RegNum - 1 ' Decremento do ponteiro
            If RegNum <= 0 Then RegNum = 0
            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens a blank entry with defaults taken from the selected vehicle. RegNum is left as it was,
    ''' and that row is shown again if the entry is cancelled.
    ''' </summary>
    Private Sub bt_Novo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Preparar o form para um registo novo

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If

        If SavRegTest() = False Then

            ShowWaitCursor(True)
            ' pic_Form_Click sets ModoGrid to False before it can call back into this handler on
            ' an empty grid, so the nested call does not switch views again.
            If ModoGrid = True Then pic_Form_Click(Nothing, Nothing)

            ' LimpaForm clears InfoAlt, so the new-record flags are set after it.
            LimpaForm() ' Limpar o form para carregar os defaults
            RegNovo = True
            InfoAlt = True
            pnl_Alteravel.Enabled = True
            lbl_TotalReg.Text = ""
            ' ----------------------------
            dtp_Data.Value = Today
            ' Setting the fuel from the vehicle's default fuel raises
            ' cmb_Combustivel_SelectedIndexChanged, which fills the unit cost from
            ' Aux_Combustivel. The default arrives as the string in the vehicle item's Opcional
            ' and is converted back to a GUID here.
            FindComboItemGUID(cmb_Combustivel, _
            String2Guid(CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUIDOpcional).Opcional))
            ' Starts from the vehicle's stored odometer. SavInfo asks before accepting a lower
            ' reading and rejects readings that do not fit between neighbouring records.
            txb_NKm.Text = CStr(Odometro)

            txb_Quantidade.Focus()

            ' Switches the toolbar to editing: Save and Cancelar show, while New, Delete and
            ' Search hide.
            BotoesVisible(False)

            ShowWaitCursor(False)

        End If

    End Sub

    ''' <summary>
    ''' Deletes by marking the row del=1 and clearing upd and ins. Every query in this form filters
    ''' on del=0, so the row vanishes from both tables.
    ''' </summary>
    Private Sub bt_Apagar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Apagar o registo actual

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If


        ' A new entry has no stored row yet, so there is nothing to delete.
        If RegNovo = True Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_RegNovo"), MsgBoxStyle.Exclamation)
            Return
        End If


        ' With no rows left, the vehicle selection is dropped after the message.
        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemRegistos"), MsgBoxStyle.Exclamation)
            RenvotiaDBCE.Close()
            bt_Pesquisar.Visible = False
            cmb_Veiculo.SelectedIndex = -1
            InfoAlt = False
            Return
        End If

        If MsgBox(LoadResGlobal.GetString(AppIdioma + "_Apagar"), _
                MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Return

        ShowWaitCursor(True)

        Try
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            Dim cmd As New SqlCeCommand("Update " + MainTable + " SET del=1, upd=0, ins=0 WHERE ab_Cod" + _
                                " = '" + Dt_Main.Rows(RegNum).Item(MainTableKeys).ToString + "'", RenvotiaDBCE)
            cmd.ExecuteNonQuery()
            ' Both tables are refilled from their adapters, which keep the current vehicle and
            ' search filter, so Dt_Main and the grid stay row-for-row aligned.
            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

            ' RegNum still holds the old index, which now points to the row after the deleted one,
            ' and bt_MovPrev_Click steps back one. For example, deleting the 3rd of 6 rows (RegNum
            ' 2) leaves 5 rows, Prev makes RegNum 1, and the counter reads "2/5".
            If Dt_Main.Rows.Count > 0 Then ' Ainda há registos para mostrar
                RenvotiaDBCE.Close()
                bt_MovPrev_Click(Nothing, Nothing) ' Vai para o registo anterior
                lbl_TotalReg.Text = CStr(RegNum + 1) & "/" & CStr(Dt_Main.Rows.Count)
            Else

                ' After deleting the vehicle's last record, the user either drops the vehicle or
                ' starts a new entry.
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), _
                        MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    RenvotiaDBCE.Close()
                    bt_Pesquisar.Visible = False
                    cmb_Veiculo.SelectedIndex = -1
                    InfoAlt = False
                Else
                    If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                    bt_Novo_Click(Nothing, Nothing)

                End If

            End If

            ShowWaitCursor(False)

        Catch oErc As System.Data.SqlServerCe.SqlCeException
            ShowWaitCursor(False)
            MsgBox(CStr(Err.Number) & "- " & oErc.Message, MsgBoxStyle.Critical)
        Catch oExc As Exception
            ShowWaitCursor(False)
            MsgBox(CStr(Err.Number) & " - " & oExc.Message, MsgBoxStyle.Critical)
        End Try


    End Sub

    ''' <summary>
    ''' Throws away the edits on screen. It does nothing in grid mode, because there are no editable
    ''' fields there.
    ''' </summary>
    Private Sub bt_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If ModoGrid = True Then Return

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If


        ' The flags are cleared before the empty check so that bt_Novo_Click's SavRegTest does not
        ' ask again about the edits just discarded.
        InfoAlt = False
        RegNovo = False

        If Dt_Main.Rows.Count = 0 Then
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma + "_Zero"), Me.Text), _
                       MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
                Return
            Else
                If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                bt_Novo_Click(Nothing, Nothing)
                Return
            End If
        End If

        ' Reloads Dt_Main's row RegNum into the fields, which overwrites the discarded values.
        ' After a cancelled new entry, this is the record that was shown before.
        BotoesVisible(True) ' Mostra os botões necessários à navegação inicial
        MostraRegistos()
        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' The result of SavInfo is not used here. On failure the fields stay as typed, so the user can
    ''' correct them and save again.
    ''' </summary>
    Private Sub bt_Gravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Gravar na BD

        If ModoGrid = True Then Return

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If

        SavInfo()

    End Sub

    ''' <summary>
    ''' Switches to the single-record view, showing the grid's highlighted row. An empty grid starts
    ''' a new entry instead.
    ''' </summary>
    Private Sub pic_Form_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Form.Click
        ' Máximizar o Form

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If

        ' Mudar para o modo Lista
        ShowWaitCursor(True)
        ModoGrid = False
        pnl_Alteravel.Visible = True
        pnl_Grelha.Visible = False
        pic_Form.Visible = False
        pic_Grelha.Visible = True
        If Dt_Grid.Rows.Count = 0 Then
            bt_Novo_Click(Nothing, Nothing)
        Else

            ' The grid's current row becomes RegNum, which relies on Dt_Grid and Dt_Main holding
            ' the same rows in the same order.
            RegNum = dGrid.CurrentRowIndex
            bt_Pesquisar.Visible = True
            MostraRegistos()

        End If

        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Switches to the grid view after settling unsaved edits. An active search must be abandoned
    ''' first, and the grid is reloaded with Filtro so it matches Dt_Main.
    ''' </summary>
    Private Sub pic_Grelha_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Grelha.Click

        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_SemVeic"), MsgBoxStyle.Exclamation)
            Return
        End If


        If SavRegTest() = False Then

            ' The user must confirm leaving search mode. bt_Cancel_Click then ends the search and
            ' redisplays the current record.
            If EmPesq = True Then
                If MsgBox(LoadResGeral.GetString(AppIdioma + "_TiraPesq"), _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    Return
                Else
                    bt_Cancel_Click(Nothing, Nothing)
                End If
            End If

            If Dt_Main.Rows.Count = 0 Then

                Dt_Grid.Clear()

            Else

                CarregarGrid(Filtro)

            End If

            ShowWaitCursor(True)
            pnl_Alteravel.Visible = False
            pnl_Grelha.Visible = True
            pic_Form.Visible = True
            pic_Grelha.Visible = False
            ' No text box is visible in the grid, so the input panel is turned off and search is
            ' hidden.
            InPanel.Enabled = False
            bt_Pesquisar.Visible = False

            ModoGrid = True
            ShowWaitCursor(False)

        End If

    End Sub

#End Region

#Region " =========================================== Pesquisa de registos ===================================================== "

    ''' <summary>
    ''' Enters query-by-example mode. The fields are cleared to take criteria, and EmPesq makes the
    ''' key, combo and date handlers stop treating input as an edit.
    ''' </summary>
    Public Sub bt_Pesquisar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() = False Then

            ShowWaitCursor(True)

            LimpaForm() 'Limpar o form e habilitar a pesquisa

            InfoAlt = False
            RegNovo = False
            EmPesq = True

            txb_Quantidade.Focus()

            ' chk_Data lets the user leave the date out of the criteria. chk_Cheio is disabled
            ' because the full-tank box never takes part in the search.
            chk_Data.Visible = True
            pic_SearchMode.Visible = True
            chk_Cheio.Enabled = False
            ' Only OK and Cancel stay on the toolbar until the search ends.
            HideBts(True)
            ShowWaitCursor(False)

        End If

    End Sub

    ''' <summary>
    ''' Acts on Pesquisar's result. Results 0 and 1 leave search mode and restore the browsing
    ''' toolbar. Result 2 clears the fields for new criteria and returns early, so the toolbar keeps
    ''' only OK and Cancel.
    ''' </summary>
    Private Sub bt_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If EmPesq = True Then
            Select Case Pesquisar() ' FAz a pesquisa
                Case 0
                    EmPesq = False
                    chk_Data.Visible = False
                    pic_SearchMode.Visible = False
                    chk_Cheio.Enabled = True

                Case 1
                    EmPesq = False
                    chk_Data.Visible = False
                    pic_SearchMode.Visible = False
                    chk_Cheio.Enabled = True
                Case 2
                    LimpaForm()
                    txb_Quantidade.Focus()
                    chk_Data.Visible = True
                    pic_SearchMode.Visible = True
                    chk_Cheio.Enabled = False
                    Return

            End Select
        End If

        HideBts(False)

    End Sub

    ''' <summary>
    ''' Leaves search mode without running a query. Dt_Main still holds the set loaded before the
    ''' search, so the current record is shown again.
    ''' </summary>
    Private Sub bt_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If EmPesq = True Then
            EmPesq = False
            chk_Data.Visible = False
            pic_SearchMode.Visible = False
            chk_Cheio.Enabled = True
            MostraRegistos()
        End If
        HideBts(False)


    End Sub

#End Region

#Region " =========================================== Mostrar Os Registos ======================================================== "

    ''' <summary>
    ''' Copies row RegNum of Dt_Main into the fields. It needs a non-empty Dt_Main and an in-range
    ''' RegNum, because it does no bounds check itself. The km or miles column and the litre or
    ''' gallon columns are chosen by App_Km and App_Ltr.
    ''' </summary>
    Private Sub MostraRegistos()

        ShowWaitCursor(True)

        ' MostraReg stops cmb_Combustivel_SelectedIndexChanged and dtp_Data_ValueChanged from
        ' treating the change as a user edit (overwriting the stored unit cost, or showing the edit
        ' buttons while browsing).
        MostraReg = True
        ' The counter is one-based. RegNum 0 of 12 rows shows "1/12".
        lbl_TotalReg.Text = CStr(RegNum + 1) & "/" & CStr(Dt_Main.Rows.Count)

        ' The stored flag is read with CBool, so any nonzero value shows as checked.
        chk_Cheio.Checked = CBool(Dt_Main.Rows(RegNum).Item("ab_DepCheio"))

        FindComboItemGUID(cmb_Combustivel, _
        CType(Dt_Main.Rows(RegNum).Item("ab_Combust"), Guid))

        ' A null date leaves the picker showing the previous record's date.
        If IsDBNull(Dt_Main.Rows(RegNum).Item("ab_Data")) = False Then
            dtp_Data.Value = CDate(Dt_Main.Rows(RegNum).Item("ab_Data").ToString)
        End If

        If App_Km = True Then
            ' Values are rounded to 2 decimals for display, so 45.678 litres shows as 45.68.
            txb_NKm.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_Km")), 2))
        Else
            txb_NKm.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_Miles")), 2))
        End If

        If App_Ltr = True Then
            txb_Quantidade.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_Litros")), 2))
            txb_CustoLtr.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_CustoL")), 2))
            txb_Total.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_ValorL")), 2))
        Else
            txb_Quantidade.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_Galoes")), 2))
            txb_CustoLtr.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_CustoG")), 2))
            txb_Total.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("ab_ValorG")), 2))
        End If

        ' Loading the fields counts as no change, so the record starts out unmodified.
        InfoAlt = False
        MostraReg = False
        ShowWaitCursor(False)

    End Sub

#End Region

#Region "  ============================================= Funções de Apoio ==================================================== "

    ''' <summary>
    ''' Blanks the fields. On Error Resume Next lets the remaining assignments run if one of them
    ''' fails.
    ''' </summary>
    Private Sub LimpaForm()
        ' Rotina para limpar o form
        On Error Resume Next

        chk_Cheio.Checked = False
        cmb_Combustivel.SelectedIndex = -1
        txb_NKm.Text = ""
        txb_Quantidade.Text = ""
        txb_CustoLtr.Text = ""
        dtp_Data.Value = Today
        txb_Total.Text = ""
        ' Clearing the fuel combo and resetting the date can raise handlers that set InfoAlt when
        ' neither MostraReg nor EmPesq is on. Resetting InfoAlt last undoes that flag, but not the
        ' toolbar change those handlers may make.
        InfoAlt = False

    End Sub

    ''' <summary>
    ''' Returns True when validation, the future-date check, either odometer range check or an error
    ''' stops the save, so callers cancel their own action. Other exits return False.
    ''' </summary>
    Private Function SavInfo() As Boolean
        ' Callers treat True as "stay on this record": bt_Gravar ignores the result, SavRegTest
        ' passes it on, and Closing cancels the close. Returns inside the Try still reach Finally,
        ' which closes the connection.
        Dim CustoGal As Single, CustoLtr As Single, TotalGal As Single
        Dim TotalLtr As Single, quanGal As Single, quanLtr As Single
        Dim kmReal As Single, milesReal As Single, Valor As Integer
        Dim GUIDNovo As Guid

        ' Verificar Validação
        If Validar() = True Then
            SavInfo = True ' Erro!!!!!!
            Return SavInfo
        End If

        Try '******************************************************************************

            ' A fill-up dated after today is refused.
            If dtp_Data.Value.Date > Today Then
                MsgBox(LoadResGlobal.GetString(AppIdioma + "_DataSup"), MsgBoxStyle.Exclamation)
                Return True
            End If

            ShowWaitCursor(True)

            Dim cmd As New SqlCeCommand("", RenvotiaDBCE)

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()

            ' Valor is always in km, because it is compared with ab_Km below. A reading entered in
            ' miles is converted with Conversoes(2, ...).
            If App_Km Then
                Valor = CInt(txb_NKm.Text.Trim)
            Else
                Valor = CInt(Conversoes(2, CSng(txb_NKm.Text.Trim)))
            End If

            Dim FiltroOdom As String = ""

            ' When editing, the record's own stored reading is excluded, so it cannot conflict
            ' with its new value.
            If RegNovo = False Then FiltroOdom = " AND ab_Cod <> '" + _
                        Dt_Main.Rows(RegNum).Item(MainTableKeys).ToString + "'"

            ' -- Inferior ---------------------------------------

            cmd.CommandText = "SELECT MIN(ab_Km) FROM Abastecimentos WHERE del = 0 AND " + _
                              "ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                        C_CombosGUIDOpcional).Codigo.ToString + _
                              "' AND ab_Data >='" + Format(dtp_Data.Value, "MM-dd-yyyy") + "'" + FiltroOdom

            ' The lowest km among this vehicle's records dated on or after the entry's date must
            ' be above the new reading. A null MIN becomes -1 through CNull and skips the check.
            ' For example, a later record at 12000 km rejects an entry of 12500.
            Dim OdomSeguinte As Integer = CInt(CNull(cmd.ExecuteScalar(), CStr(-1)))

            If OdomSeguinte > 0 Then
                If Valor >= OdomSeguinte Then
                    ShowWaitCursor(False)
                    MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma + "_OdomInv"), vbCrLf), MsgBoxStyle.Exclamation)
                    Return True
                End If
            End If

            ' -- Superior ---------------------------------------

            cmd.CommandText = "SELECT MAX(ab_Km) FROM Abastecimentos WHERE del = 0 AND " + _
                             "ab_Veiculo = '" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                    C_CombosGUIDOpcional).Codigo.ToString + _
                             "' AND ab_Data <='" + Format(dtp_Data.Value, "MM-dd-yyyy") + "'" + FiltroOdom

            ' The highest km among records dated on or before the entry's date must be below the
            ' new reading. For example, an earlier record at 11000 km rejects an entry of 10900.
            Dim OdomPrecedente As Integer = CInt(CNull(cmd.ExecuteScalar(), CStr(-1)))

            If OdomPrecedente > 0 Then
                If Valor <= OdomPrecedente Then
                    ShowWaitCursor(False)
                    MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma + "_OdomInv"), vbCrLf), MsgBoxStyle.Exclamation)
                    Return True
                End If
            End If

            ' -- Actualizar a tabela Veiculos --------------------

            If CInt(txb_NKm.Text.Trim) < CInt(Odometro) Then
                ShowWaitCursor(False)
                ' A reading below the vehicle's stored odometer needs confirmation, and No cancels
                ' the save. The comparison is in the displayed unit, like Odometro.
                If MsgBox(SubstituirTexto(LoadResGlobal.GetString(AppIdioma + "_OdomInferior"), vbCrLf), _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation) = MsgBoxResult.No Then
                    Return True
                End If
            ElseIf CInt(txb_NKm.Text.Trim) > CInt(Odometro) Then

                ' A reading above the stored odometer updates Veiculos in both units, with
                ' Conversoes(1, ...) giving miles from km and Conversoes(2, ...) giving km from
                ' miles. An equal reading leaves Veiculos untouched.
                If App_Km Then

                    cmd.CommandText = _
                            "UPDATE Veiculos SET upd =1, ve_km =" & CStr(CInt(txb_NKm.Text.Trim)) & _
                                   ", ve_Miles =" & CStr(CInt(Conversoes(1, CSng(txb_NKm.Text.Trim)))) & " WHERE ve_Cod ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                                                      C_CombosGUIDOpcional).Codigo.ToString + "'"
                Else

                    cmd.CommandText = _
                               "UPDATE Veiculos SET upd =1, ve_Miles =" & CStr(CInt(txb_NKm.Text.Trim)) & _
                                      ", ve_Km =" & CStr(CInt(Conversoes(2, CSng(txb_NKm.Text.Trim)))) & " WHERE ve_Cod ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                                                         C_CombosGUIDOpcional).Codigo.ToString + "'"
                End If

                cmd.ExecuteNonQuery()
                ' The next new entry will default to this reading.
                Odometro = CDbl(txb_NKm.Text)

            End If


            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()


            ' A new record gets its key from NewId(). Selecting it through App_Config needs at
            ' least one row there, because ExecuteScalar takes the first column of the first row.
            ' An edited record keeps its key, so the position lookup below works for both cases.
            If RegNovo Then
                ' Preparar a declaração SQL para registo novo
                cmd.CommandText = "SELECT NewId() as GUID FROM App_Config"
                If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
                GUIDNovo = CType(cmd.ExecuteScalar, Guid)
            Else
                GUIDNovo = CType(Dt_Main.Rows(RegNum).Item(MainTableKeys), Guid)
            End If

            ' Validação para colocar os valores com PONTOS
            If App_Km = True Then
                ' Both odometer units are stored as whole numbers, so 15234.6 km in the field
                ' becomes 15235 once CInt rounds it.
                kmReal = CInt(GetPureValue(txb_NKm.Text))
                milesReal = CInt(Conversoes(1, CSng(GetPureValue(txb_NKm.Text))))
            Else
                kmReal = CInt(Conversoes(2, CSng(GetPureValue(txb_NKm.Text))))
                milesReal = CInt(GetPureValue(txb_NKm.Text))
            End If

            ' Quantity and unit cost are likewise stored in litres and gallons: a quantity in
            ' litres is Conversoes(3, ...) gallons, a price per litre Conversoes(4, ...) per gallon;
            ' the total paid is the same in both.
            If App_Ltr = True Then
                quanLtr = CSng(GetPureValue(txb_Quantidade.Text))
                CustoLtr = CSng(GetPureValue(txb_CustoLtr.Text))
                TotalLtr = CSng(GetPureValue(txb_Total.Text))
                quanGal = Conversoes(3, CSng(GetPureValue(txb_Quantidade.Text)))
                CustoGal = Conversoes(4, CSng(GetPureValue(txb_CustoLtr.Text)))
                TotalGal = TotalLtr
            Else
                quanLtr = Conversoes(4, CSng(GetPureValue(txb_Quantidade.Text)))
                CustoLtr = Conversoes(3, CSng(GetPureValue(txb_CustoLtr.Text)))
                TotalLtr = CSng(GetPureValue(txb_Total.Text))
                quanGal = CSng(txb_Quantidade.Text)
                CustoGal = CSng(txb_CustoLtr.Text)
                TotalGal = CSng(txb_Total.Text)
            End If

            ' Builds the INSERT or UPDATE by concatenation. Each number has DecSep replaced by "."
            ' so the SQL literal parses in any locale, and dates go in as MM-dd-yyyy. The
            ' full-tank flag is CInt of a Boolean, which gives -1 when checked and 0 when not. An
            ' update marks the row upd=1 and never changes its vehicle or key.
            If RegNovo = True Then
                ' Preparar a declaração SQL para registo novo

                cmd.CommandText = "INSERT INTO Abastecimentos " & _
                        "(ab_Cod, ab_Veiculo, ab_Combust, ab_DepCheio," & _
                       " ab_Km, ab_Miles, ab_Litros, ab_Galoes, ab_CustoL, ab_CustoG, ab_ValorL," & _
                       " ab_ValorG, ab_Data,ins, del) " & _
                    "VALUES ('" & GUIDNovo.ToString & "', '" & _
                     CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUIDOpcional).Codigo.ToString & "' , '" & _
                    CType(cmb_Combustivel.Items(cmb_Combustivel.SelectedIndex), C_CombosGUID).Codigo.ToString & "' ," & CStr(CInt(chk_Cheio.Checked)) & ", " & _
                    Replace(CStr(kmReal), DecSep, ".") & ", " & _
                    Replace(CStr(milesReal), DecSep, ".") & ", " & _
                    Replace(CStr(quanLtr), DecSep, ".") & ", " & _
                    Replace(CStr(quanGal), DecSep, ".") & "," & _
                    Replace(CStr(CustoLtr), DecSep, ".") & ", " & _
                    Replace(CStr(CustoGal), DecSep, ".") & ", " & _
                    Replace(CStr(TotalLtr), DecSep, ".") & ", " & _
                    Replace(CStr(TotalGal), DecSep, ".") & ", '" & _
                    Format(dtp_Data.Value, "MM-dd-yyyy") & "', " & _
                    "1, " & _
                    "0)"

                '1, 0 ---- row new and not deleted
            Else
                ' Preparar a declaração SQL para registo existente
                cmd.CommandText = "UPDATE Abastecimentos " & _
                                                "SET " & _
                                                "ab_Combust ='" & _
                                        CType(cmb_Combustivel.Items( _
                                            cmb_Combustivel.SelectedIndex), _
                                            C_CombosGUID).Codigo.ToString & "', " & _
                                        "ab_DepCheio = " & CStr(CInt(chk_Cheio.Checked)) & ", " & _
                                        "ab_Km = " & _
                                            Replace(CStr(kmReal), DecSep, ".") & ", " & _
                                        "ab_Miles=" & _
                                             Replace(CStr(milesReal), DecSep, ".") & ", " & _
                                        "ab_litros=" & _
                                             Replace(CStr(quanLtr), DecSep, ".") & ", " & _
                                        "ab_Galoes =" & _
                                            Replace(CStr(quanGal), DecSep, ".") & ", " & _
                                        "ab_CustoL =" & _
                                            Replace(CStr(CustoLtr), DecSep, ".") & ", " & _
                                        "ab_CustoG=" & _
                                            Replace(CStr(CustoGal), DecSep, ".") & ", " & _
                                        "ab_ValorL=" & _
                                            Replace(CStr(TotalLtr), DecSep, ".") & ", " & _
                                        "ab_ValorG=" & _
                                            Replace(CStr(TotalGal), DecSep, ".") & ", " & _
                                        "ab_Data = '" & _
                                            Format(dtp_Data.Value, "MM-dd-yyyy") & "', upd=1 " & _
                                        "WHERE ab_cod = '" & _
                                    Dt_Main.Rows(RegNum).Item(MainTableKeys).ToString + "'"

            End If

            ' Earlier steps may have closed the connection, so it is reopened if needed before the
            ' write.
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            cmd.ExecuteNonQuery() ' Executar os updates
            SavInfo = False

            ' Reloading both tables picks up the new or changed row in its sorted place.
            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

            ' --------------------- Determina a posição do registo gravado--------------------
            Try
                Dim mFind As Integer
                Dim RowIdx As Object() = {Format(dtp_Data.Value, "MM-dd-yyyy"), GUIDNovo}
                ' The view is sorted ascending by date and then key, built from MainTableSort:
                ' "ORDER BY ab_Data DESC" becomes "ab_Data " and then "ab_Data , ab_Cod". Find
                ' then looks up the saved row by its date string and GUID.
                Dt_Main.DefaultView.Sort = Replace(Replace(MainTableSort, "ORDER BY ", ""), "DESC", "") & _
                                                        ", " & MainTableKeys
                mFind = Dt_Main.DefaultView.Find(RowIdx)

                ' The view's index is mapped back to the row's place in Dt_Main, which is
                ' sorted the other way. When the row is not found, or Find throws and the
                ' empty Catch below swallows it, RegNum keeps its old value.
                If mFind <> -1 Then RegNum = Dt_Main.Rows.IndexOf(Dt_Main.DefaultView(mFind).Row)

            Catch exc As Exception ' Ocorre devido à mudança de ordenação no grid do form
            End Try

            ' The record is now stored, so the flags clear and the form returns to browsing on the
            ' saved row.
            InfoAlt = False
            RegNovo = False

            BotoesVisible(True) ' Mostra os botões necessários à navegação inicial
            MostraRegistos()

            ShowWaitCursor(False)

        Catch oErc As System.Data.SqlServerCe.SqlCeException
            ShowWaitCursor(False)
            MsgBox(CStr(oErc.NativeError) & " - " & oErc.Message, MsgBoxStyle.OkOnly)
            SavInfo = True
        Catch oExc As Exception
            ShowWaitCursor(False)
            MsgBox(CStr(Err.Number) & " - " & Err.Description, MsgBoxStyle.OkOnly)
            SavInfo = True
        Finally
            RenvotiaDBCE.Close()

        End Try

    End Function

    ''' <summary>
    ''' Returns True when any required field is empty. It lists the missing field names in one
    ''' message, and focus ends on the last empty field checked, since each failing check takes
    ''' focus in turn.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim strErro As String = ""
        Dim bError As Boolean

        If dtp_Data.Value.ToString() = "" Then
            strErro = strErro + _
                        LoadResGeral.GetString(AppIdioma + "_Data") & ", "
            bError = True
        End If

        If cmb_Combustivel.SelectedIndex = -1 Then
            strErro = strErro + _
                        LoadResGlobal.GetString(AppIdioma + "_Combustivel") & ", "
            bError = True
            cmb_Combustivel.Focus()
        End If

        If txb_NKm.Text.Trim = "" Then
            strErro = strErro + _
                        LoadResGeral.GetString(AppIdioma + "_Odometro") & ", "
            bError = True
            txb_NKm.Focus()
        End If

        If txb_Quantidade.Text.Trim = "" Then
            strErro = strErro + _
                        LoadResGlobal.GetString(AppIdioma + "_ValQuant") & ", "
            bError = True
            txb_Quantidade.Focus()
        End If

        If txb_CustoLtr.Text.Trim = "" Then

            strErro = strErro + _
                        LoadResGlobal.GetString(AppIdioma + "_ValCusto") & ", "
            bError = True
            txb_CustoLtr.Focus()
        End If


        If txb_Total.Text.Trim = "" Then

            strErro = strErro + _
                        LoadResGeral.GetString(AppIdioma + "_Valor") & ", "
            bError = True
            txb_Total.Focus()
        End If

        ' Removes the trailing ", ", so "Data, Valor, " becomes "Data, Valor".
        If Len(strErro) > 0 Then
            strErro = Mid(strErro, 1, Len(strErro) - 2)
        End If

        If bError = True Then
            Beep()
            Beep()
            MsgBox(LoadResGlobal.GetString(AppIdioma + "_Obrig") & vbCrLf & _
                                                    strErro, MsgBoxStyle.Information)
        End If

        Return bError

    End Function

    ''' <summary>
    ''' Returns True when the caller must abandon its action. With no pending edits it returns False
    ''' without asking. Yes returns SavInfo's result. No discards the edits, shows the stored row or
    ''' a cleared disabled panel, and returns False. Cancel keeps the edits and returns True. An
    ''' error is shown, and the function returns False.
    ''' </summary>
    Private Function SavRegTest() As Boolean
        Dim resp As Integer

        ' Fazer o teste para saber se é necessário gravar o registo actual
        Try
            If InfoAlt = True Or RegNovo = True Then
                resp = MsgBox(LoadResGlobal.GetString(AppIdioma + "_SavRegTest"), _
                                                    MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                If resp = MsgBoxResult.Yes Then
                    SavRegTest = SavInfo() ' Responde grava os registos
                    Disparou = False
                ElseIf resp = MsgBoxResult.No Then ' responde não
                    InfoAlt = False
                    SavRegTest = False ' Retorna falso para o teste
                    RegNovo = False
                    Disparou = False
                    If Dt_Main.Rows.Count > 0 Then
                        MostraRegistos()
                    Else
                        LimpaForm()
                        pnl_Alteravel.Enabled = False
                    End If
                    BotoesVisible(True) ' Mostra os botões necessários à navegação inicial
                Else ' Responde cancela a acção

                    InfoAlt = True
                    SavRegTest = True
                    Disparou = False

                    Return True
                End If
            End If

        Catch
            MsgBox(CStr(Err.Number) & " - " & ErrorToString, _
                       MsgBoxStyle.Exclamation)

        End Try

    End Function

#End Region

#Region "========================================= Iniciador de Formulário ====================================================="

    Public Function Iniform() As Boolean

        ' Fills the vehicle combo from Veiculos, skipping rows marked deleted, and carries each
        ' vehicle's default fuel in the item.
        CarregarComboGUID("Veiculos", cmb_Veiculo, "ve_Cod", "ve_Matricula", _
                                 " del =0 ", False, "", "ve_Combust", _
                                 "ve_Marca", "")

        ' The selection handler treats the last item as no vehicle, so more than one item is
        ' needed for any vehicle to be selectable.
        If cmb_Veiculo.Items.Count > 1 Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region

#Region " ============================================== PESQUISA ======================================================= "

    ''' <summary>
    ''' Returns 0 when matches were loaded and the first is shown; 1 when nothing was entered (the
    ''' full list is reloaded and its first shown) or no match was found and the user declined to
    ''' retry (the edit is cancelled); 2 when no match was found and the user wants to enter new
    ''' criteria. The full-tank box is never part of the criteria.
    ''' </summary>
    Private Function Pesquisar() As Short
        ' Preparar o texto de pesquisa
        ' Devolver um parametro dependendo do resultado das pesquisas

        ShowWaitCursor(True)

        ' Each criterion is appended with a trailing " AND ". The last four characters are cut off
        ' later, so "Abastecimentos.ab_Km = 15000 AND " becomes "Abastecimentos.ab_Km = 15000 ".
        Dim FiltroSQL As New System.Text.StringBuilder

        ' Preparar o filtro de pesquisa
        If chk_Data.Checked = False Then
            ' The date is a criterion unless chk_Data is checked.
            If dtp_Data.Value.ToString() <> "" Then
                FiltroSQL.Append(MainTable)
                FiltroSQL.Append(".ab_Data ='")
                FiltroSQL.Append(Format(dtp_Data.Value, "MM-dd-yyyy"))
                FiltroSQL.Append("' AND ")
            End If
        End If

        If cmb_Combustivel.SelectedIndex <> -1 Then
            FiltroSQL.Append(MainTable)
            FiltroSQL.Append(".ab_Combust = '")
            FiltroSQL.Append(CType(cmb_Combustivel.Items(cmb_Combustivel.SelectedIndex), _
                                     C_CombosGUID).Codigo.ToString)
            FiltroSQL.Append("' AND ")
        End If

        If txb_NKm.Text <> "" Then

            FiltroSQL.Append(MainTable)

            If App_Km = True Then
                FiltroSQL.Append(".ab_Km =")

            Else
                FiltroSQL.Append(".ab_Miles =")
            End If

            ' Str always writes a point as the decimal separator, whatever the locale, so the
            ' literal stays valid SQL. The match is exact equality against the stored column of
            ' the displayed unit.
            FiltroSQL.Append(Str(GetPureValue(txb_NKm.Text)))
            FiltroSQL.Append(" AND ")

        End If

        If txb_Quantidade.Text <> "" Then

            FiltroSQL.Append(MainTable)

            If App_Ltr = True Then
                FiltroSQL.Append(".ab_Litros =")

            Else
                FiltroSQL.Append(".ab_Galoes =")
            End If

            FiltroSQL.Append(Str(GetPureValue(txb_Quantidade.Text)))
            FiltroSQL.Append(" AND ")

        End If

        If txb_CustoLtr.Text <> "" Then

            FiltroSQL.Append(MainTable)

            If App_Ltr = True Then
                FiltroSQL.Append(".ab_CustoL =")

            Else
                FiltroSQL.Append(".ab_CustoG =")
            End If

            FiltroSQL.Append(Str(GetPureValue(txb_CustoLtr.Text)))
            FiltroSQL.Append(" AND ")

        End If

        If txb_Total.Text <> "" Then

            FiltroSQL.Append(MainTable)

            If App_Ltr = True Then
                FiltroSQL.Append(".ab_ValorL =")

            Else
                FiltroSQL.Append(".ab_ValorG =")
            End If

            FiltroSQL.Append(Str(GetPureValue(txb_Total.Text)))
            FiltroSQL.Append(" AND ")

        End If

        ShowWaitCursor(False)

        ' With nothing entered, the unfiltered vehicle query is restored, reloaded and shown from
        ' its newest row.
        If FiltroSQL.Length = 0 Then
            Filtro = ""
            Pesquisar = 1 ' Caso não tenha sido introduzido nada para a pesquisa
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            Adp_Main.SelectCommand.CommandText = strAdp_Main
            Dt_Main.Rows.Clear()
            Adp_Main.Fill(Dt_Main)
            RegNum = 0
            MostraRegistos()
        Else

            Try

                Dim cmd As New SqlCeCommand("", RenvotiaDBCE)

                ' Rows are counted first, so a search with no matches leaves Dt_Main as it was.
                cmd.CommandText = "SELECT COUNT(1) FROM Abastecimentos " & _
                "WHERE del=0 AND ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                            C_CombosGUIDOpcional).Codigo.ToString + "' AND " & _
                 Mid(FiltroSQL.ToString, 1, Len(FiltroSQL.ToString) - 4)
                If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()

                If cmd.ExecuteScalar = 0 Then
                    ' On No, bt_Cancelar_Click discards and redisplays the current record. On Yes,
                    ' the adapter is reset to the full query and result 2 makes bt_Ok_Click clear
                    ' the fields for new criteria.
                    If MsgBox(LoadResGeral.GetString(AppIdioma + "_result"), _
                    MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then

                        Pesquisar = 1
                        bt_Cancelar_Click(Nothing, Nothing)

                    Else
                        If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
                        Adp_Main.SelectCommand.CommandText = strAdp_Main
                        Filtro = ""
                        Pesquisar = 2

                    End If

                Else

                    ' Coloca no ponteiro do DataReader, o registo filtrado
                    Adp_Main.SelectCommand.CommandText = _
                    "SELECT * FROM Abastecimentos WHERE del=0 AND ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                            C_CombosGUIDOpcional).Codigo.ToString + "' AND " & _
                        Mid(FiltroSQL.ToString, 1, Len(FiltroSQL.ToString) - 4) & MainTableSort

                    ' The adapter now keeps the filtered query, so refills after a save or delete
                    ' stay within the search results. Filtro keeps the same clause with a leading
                    ' " AND " for CarregarGrid.
                    Filtro = " AND " & Mid(FiltroSQL.ToString, 1, Len(FiltroSQL.ToString) - 4)
                    ' Coloca o DataTable com todos os registos dos filtros apurados
                    Dt_Main.Rows.Clear()
                    Adp_Main.Fill(Dt_Main)

                    RegNum = 0
                    MostraRegistos()
                    Pesquisar = 0

                End If

                ShowWaitCursor(False)

            Catch oErc As System.Data.SqlServerCe.SqlCeException
                ShowWaitCursor(False)
                MsgBox(CStr(oErc.NativeError) & "-" & oErc.Message, MsgBoxStyle.Critical)
            Catch oExc As Exception
                ShowWaitCursor(False)
                MsgBox(CStr(Err.Number) & " - " & oExc.Message, MsgBoxStyle.Critical)

            Finally
                RenvotiaDBCE.Close()
                InfoAlt = False
            End Try
        End If

    End Function

#End Region

#Region " =========================================== FUNÇÕES INTERNAS DIVERSAS ===================================================== "

    Private Sub HideBts(ByVal Esconder As Boolean)
        ' Mostra ou oculta os botões da toolbar

        bt_Pesquisar.Visible = Not (Esconder)
        ' True leaves only the search OK and Cancel buttons. False restores browsing: navigation,
        ' New, Delete and Search show, while Save and Cancelar hide.
        bt_Ok.Visible = Esconder
        bt_Cancel.Visible = Esconder

        If Esconder = True Then
            bt_Cancelar.Visible = False
            bt_Save.Visible = False
            bt_New.Visible = False
            bt_Delete.Visible = False
            bt_First.Visible = False
            bt_Prev.Visible = False
            bt_Next.Visible = False
            bt_Last.Visible = False

        Else
            ' Botões de navegação
            bt_Cancelar.Visible = Esconder
            bt_Save.Visible = Esconder
            bt_New.Visible = Not (Esconder)
            bt_Delete.Visible = Not (Esconder)
            bt_First.Visible = True
            bt_Prev.Visible = True
            bt_Next.Visible = True
            bt_Last.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' True shows the browsing set (Search, New, Delete). False shows the editing set (Save,
    ''' Cancelar). The navigation buttons are not touched.
    ''' </summary>
    Private Sub BotoesVisible(ByRef ActivarNovo As Boolean)
        ' Se Activanovo for TRUE coloca os botões visiveis na mostragem
        ' de registos, senão coloca visible na alteração de registos
        bt_Pesquisar.Visible = ActivarNovo
        bt_New.Visible = ActivarNovo
        bt_Save.Visible = Not (ActivarNovo)
        bt_Delete.Visible = ActivarNovo
        bt_Cancelar.Visible = Not (ActivarNovo)
    End Sub

    Private Sub CarregarGrid(ByVal Filtro As String)
        Dim SqlStr As String

        ' Builds the grid query and fills Dt_Grid from it. Column headers are localized aliases,
        ' and errors are shown without rethrowing.
        Try

            ' Definição dos parametros dos grids
            If App_Km Then
                ' Only the columns of the displayed units are shown: km or miles rounded to whole
                ' numbers, and litres or gallons with cost and total rounded to 2 decimals.
                SqlStr = ", ROUND(ab_Km, 0) AS " + LoadResLocal.GetString(AppIdioma + "_Km")
            Else
                SqlStr = ", ROUND(ab_Miles, 0) AS " + _
                                 LoadResLocal.GetString(AppIdioma + "_Milhas")
            End If

            If App_Ltr Then
                SqlStr = SqlStr & ", ROUND(ab_Litros, 2) AS " + _
                                    LoadResLocal.GetString(AppIdioma + "_Litros") & _
                                    ", ROUND(ab_CustoL, 2)  AS " + _
                                    LoadResLocal.GetString(AppIdioma + "_Custo") & _
                                    ", ROUND(ab_ValorL, 2) AS " + _
                                    LoadResLocal.GetString(AppIdioma + "_Total")
            Else
                SqlStr = SqlStr & ", ROUND(ab_Galoes, 2) AS " + _
                                    LoadResLocal.GetString(AppIdioma + "_Galoes") & _
                                    ",  ROUND(ab_CustoG, 2) AS " + _
                                    LoadResLocal.GetString(AppIdioma + "_Custo") & _
                                    ", ROUND(ab_ValorG, 2) AS " + _
                                    LoadResLocal.GetString(AppIdioma + "_Total")
            End If

            ' CONVERT style 3 formats the date as dd/mm/yy. The same vehicle filter, Filtro and
            ' ORDER BY as Dt_Main keep grid row n equal to Dt_Main row n, which the grid and
            ' RegNum syncing relies on.
            Adp_Grid = New SqlCeDataAdapter( _
                                "SELECT CONVERT(nvarchar(12), ab_Data, 3) AS " + _
                                LoadResLocal.GetString(AppIdioma + "_Data") & _
                                SqlStr & _
                                " FROM Abastecimentos WHERE del=0 AND " & _
                                "ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                            C_CombosGUIDOpcional).Codigo.ToString + "'" & _
                                Filtro & " " & MainTableSort, _
                                RenvotiaDBCE)


            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)


        Catch oErc As System.Data.SqlServerCe.SqlCeException
            ShowWaitCursor(False)
            MsgBox(CStr(oErc.NativeError) & " - " & oErc.Message, MsgBoxStyle.Critical)
        Catch oExc As Exception
            ShowWaitCursor(False)
            MsgBox(CStr(Err.Number) & " - " & oExc.Message, MsgBoxStyle.Critical)
        Finally
            RenvotiaDBCE.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Loads everything for the chosen vehicle: its description, its odometer, Dt_Main, the grid
    ''' and the adapter queries. It then starts a new entry when the vehicle has no records, or
    ''' opens search mode when it has some and the form view is active.
    ''' </summary>
    Private Sub cmb_Veiculo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                        Handles cmb_Veiculo.SelectedIndexChanged
        Dim cmd As SqlCeCommand, drD As SqlCeDataReader

        ' The last combo item is not a vehicle. Choosing it resets the selection to -1, which
        ' re-enters this handler and clears the form.
        If cmb_Veiculo.SelectedIndex <> -1 _
            AndAlso cmb_Veiculo.SelectedIndex = cmb_Veiculo.Items.Count - 1 Then
            cmb_Veiculo.SelectedIndex = -1
        End If

        If cmb_Veiculo.SelectedIndex = -1 OrElse _
            cmb_Veiculo.SelectedIndex = cmb_Veiculo.Items.Count - 1 Then
            lbl_Veiculo.Text = ""
            lbl_TotalReg.Text = ""
            LimpaForm()
            Dt_Main.Clear()
            Dt_Grid.Clear()
            pnl_Alteravel.Enabled = False
            Return
        End If


        ' The unfiltered query is kept so Pesquisar can restore it.
        strAdp_Main = "SELECT * FROM Abastecimentos WHERE del=0 AND ab_Veiculo ='" + _
                      CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                            C_CombosGUIDOpcional).Codigo.ToString + "' " + MainTableSort

        ShowWaitCursor(True)

        ' ------------------------------------------------------------------------------
        ' Preencher a diferença total do veículo, custo do primeiro litro e custo do primeiro galão
        ' --------------------------------------------------------------------------

        cmd = New SqlCeCommand("", RenvotiaDBCE)
        ' Reads the vehicle's description and its odometer in the displayed unit. The inner join
        ' means a vehicle without a matching fuel row returns nothing, which leaves the label and
        ' Odometro unchanged.
        If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()

        cmd.CommandText = _
        "SELECT ve_Marca + ' ' + ve_Modelo AS Carro, ve_Combust, " + _
        " ve_Km, ve_Miles, AuxComb_CustoL, " + _
        "AuxComb_CustoG, AuxComb_Res FROM Veiculos INNER JOIN " & _
        "Aux_Combustivel ON Veiculos.ve_Combust = Aux_Combustivel.AuxComb_Cod WHERE " & _
        "Veiculos.del=0 AND ve_cod ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                C_CombosGUIDOpcional).Codigo.ToString + "'"

        drD = cmd.ExecuteReader()

        While drD.Read()
            lbl_Veiculo.Text = CStr(drD.Item("Carro"))
            If App_Km Then
                Odometro = CDbl(drD.Item("ve_km"))
            Else
                Odometro = CDbl(drD.Item("ve_Miles"))
            End If

        End While
        drD.Close()
        RenvotiaDBCE.Close()

        Try

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            ' Adp_Main's SelectCommand is borrowed for the count and replaced by the row query
            ' afterwards.
            Adp_Main.SelectCommand = New SqlCeCommand("SELECT COUNT(1) FROM Abastecimentos " & _
                    "WHERE del=0 AND ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                        C_CombosGUIDOpcional).Codigo.ToString + "'", RenvotiaDBCE)


            ' A vehicle without fill-ups offers to start one. No drops the selection. Yes prepares
            ' the empty tables and then opens a new entry.
            If GetPureValue(Adp_Main.SelectCommand.ExecuteScalar.ToString) <= 0 Then
                ShowWaitCursor(False)
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma + "_Zero"), Me.Text), _
                        MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                    RenvotiaDBCE.Close()
                    bt_Pesquisar.Visible = False
                    cmb_Veiculo.SelectedIndex = -1
                    InfoAlt = False
                    Return
                Else

                    Dt_Main.Clear()
                    ' Preparar a Adaptador com o Datatable e manter dados em memória

                    Adp_Main.SelectCommand = New SqlCeCommand("SELECT * FROM Abastecimentos " & _
                        "WHERE del=0 AND ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                            C_CombosGUIDOpcional).Codigo.ToString + "' " & _
                        MainTableSort, RenvotiaDBCE)

                    Bldr_Main = New SqlCeCommandBuilder(Adp_Main)

                    Filtro = ""
                    CarregarGrid(Filtro)
                    Adp_Main.Fill(Dt_Main)
                    ' Dt_Main is keyed on ab_Cod for lookups by key.
                    Dt_Main.PrimaryKey = New DataColumn() {Dt_Main.Columns(MainTableKeys)}
                    pnl_Alteravel.Enabled = True

                    RenvotiaDBCE.Close()
                    If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                    bt_Novo_Click(Nothing, Nothing)
                    Return

                End If

            Else
                Dt_Main.Clear()
                ' Preparar a Adaptador com o Datatable e manter dados em memória

                Adp_Main.SelectCommand = New SqlCeCommand("SELECT * FROM Abastecimentos " & _
                        "WHERE del=0 AND ab_Veiculo ='" + CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), _
                                                            C_CombosGUIDOpcional).Codigo.ToString + "' " & _
                        MainTableSort, RenvotiaDBCE)

                ' A vehicle with fill-ups is loaded with RegNum at the newest row and no filter.
                Bldr_Main = New SqlCeCommandBuilder(Adp_Main)
                Adp_Main.Fill(Dt_Main)
                Dt_Main.PrimaryKey = New DataColumn() {Dt_Main.Columns(MainTableKeys)}

                RegNum = 0
                Filtro = ""
                CarregarGrid(Filtro)
                pnl_Alteravel.Enabled = True

                ' In form view the user lands directly in search mode. Cancel there shows the
                ' newest record.
                If ModoGrid = False Then bt_Pesquisar_Click(Nothing, Nothing)

                Return

            End If


        Catch oErc As System.Data.SqlServerCe.SqlCeException
            ShowWaitCursor(False)
            MsgBox(CStr(oErc.NativeError) & " - " & oErc.Message, MsgBoxStyle.Critical)
        Catch oExc As Exception
            ShowWaitCursor(False)
            MsgBox(CStr(Err.Number) & " - " & oExc.Message, MsgBoxStyle.Critical)
        Finally

            ' The wait cursor is cleared on every path, including the early Returns inside the
            ' Try.
            ShowWaitCursor(False)
        End Try

    End Sub

    Private Sub cmb_Veiculo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_Veiculo.GotFocus
        ' Asks about pending edits when the user heads for the vehicle combo. The result is
        ' ignored, so the focus change itself cannot be cancelled.
        SavRegTest()
    End Sub

    Private Sub chk_Cheio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_Cheio.Click

        ' Outside search mode, clicking the full-tank box counts as an edit.
        If EmPesq = True Then Return
        InfoAlt = True
        BotoesVisible(False)

    End Sub

    Private Sub dtp_Data_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtp_Data.ValueChanged

        ' Date changes made by MostraRegistos or while searching are not edits.
        If EmPesq = True Or MostraReg = True Then Return

        If InfoAlt = False Then
            InfoAlt = True
            BotoesVisible(False) ' Mostra os botões necessários à navegação inicial
        End If

        ' Focus moves off the picker to chk_Data after each change.
        chk_Data.Focus()

    End Sub

    Private Sub txb_Dec9_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                Handles txb_Total.KeyPress
        ' Filters keys for the total box. Digits ('0' to '9', codes 48 to 57), backspace (8) and
        ' one DecSep are allowed, up to 9 characters. With DecSep "," and text "123,45", a second
        ' "," is refused. The filter applies in search mode too, and only a key that passes it
        ' marks the record edited.
        Dim txb As TextBox = CType(sender, TextBox)

        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And _
           (Asc(e.KeyChar) <> 8) And (Asc(e.KeyChar) <> Asc(DecSep)) Then
            Beep()
            e.Handled = True
            Return
        End If

        If Asc(e.KeyChar) = Asc(DecSep) And (InStr(txb.Text, DecSep)) <> 0 Then
            Beep()
            e.Handled = True
            Return
        End If

        If txb.Text.Length >= 9 And (Asc(e.KeyChar) <> 8) Then
            Beep()
            e.Handled = True
            Return
        End If

        If EmPesq = True Then Return

        If InfoAlt = False Then
            InfoAlt = True
            BotoesVisible(False) ' Mostra os botões necessários à navegação inicial
        End If


    End Sub

    Private Sub txb_Dec5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                            Handles txb_Quantidade.KeyPress, txb_CustoLtr.KeyPress
        ' Same filter as the total box, but limited to 5 characters, so "45.67" is full.
        Dim txb As TextBox = CType(sender, TextBox)

        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And _
           (Asc(e.KeyChar) <> 8) And (Asc(e.KeyChar) <> Asc(DecSep)) Then
            Beep()
            e.Handled = True
            Return
        End If

        If Asc(e.KeyChar) = Asc(DecSep) And (InStr(txb.Text, DecSep)) <> 0 Then
            Beep()
            e.Handled = True
            Return
        End If

        If txb.Text.Length >= 5 And (Asc(e.KeyChar) <> 8) Then
            Beep()
            e.Handled = True
            Return
        End If

        If EmPesq = True Then Return

        If InfoAlt = False Then
            InfoAlt = True
            BotoesVisible(False) ' Mostra os botões necessários à navegação inicial
        End If

    End Sub

    Private Sub txb_NotDec_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                        Handles txb_NKm.KeyPress
        ' Whole numbers only, up to 7 digits, so the largest reading that can be typed is 9999999.
        Dim txb As TextBox = CType(sender, TextBox)

        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And _
                                               (Asc(e.KeyChar) <> 8) Then
            Beep()
            e.Handled = True
            Return
        End If


        If txb.Text.Length >= 7 And (Asc(e.KeyChar) <> 8) Then
            Beep()
            e.Handled = True
            Return
        End If

        If EmPesq = True Then Return

        If InfoAlt = False Then
            InfoAlt = True
            BotoesVisible(False) ' Mostra os botões necessários à navegação inicial
        End If

    End Sub

    Private Sub txb_Quant_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Quantidade.KeyUp
        If EmPesq = True Then Return
        ' Total is recomputed from quantity times unit cost, rounded to 2 decimals, with CEmpty
        ' given "1" as the fallback for each operand. For example, 40 × 1.659 gives 66.36.
        txb_Total.Text = CStr(Math.Round(GetPureValue(CEmpty(txb_Quantidade.Text.Trim, CStr(1))) * _
                                    GetPureValue(CEmpty(txb_CustoLtr.Text.Trim, CStr(1))), 2))
    End Sub

    Private Sub txb_CustoLtr_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_CustoLtr.KeyUp
        If EmPesq = True Then Return
        ' Same total recomputation when the unit cost is typed.
        txb_Total.Text = CStr(Math.Round(GetPureValue(CEmpty(txb_Quantidade.Text.Trim, CStr(1))) * _
                                    GetPureValue(CEmpty(txb_CustoLtr.Text.Trim, CStr(1))), 2))
    End Sub

    Private Sub txb_Total_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Total.KeyUp
        If EmPesq = True Then Return
        ' Typing the total recomputes quantity as total divided by unit cost. For example, 50 /
        ' 1.6 gives 31.25.
        txb_Quantidade.Text = CStr(Math.Round(GetPureValue(CEmpty(txb_Total.Text.Trim, CStr(1))) / _
                                    GetPureValue(CEmpty(txb_CustoLtr.Text.Trim, CStr(1))), 2))
    End Sub

    ''' <summary>
    ''' A user's fuel choice counts as an edit and overwrites the unit cost with that fuel's stored
    ''' price in the displayed unit, unrounded. Nothing happens while searching or while
    ''' MostraRegistos fills the fields.
    ''' </summary>
    Private Sub cmb_Combustivel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                                        Handles cmb_Combustivel.SelectedIndexChanged
        Dim SqlReader As SqlCeDataReader
        Dim cmd As SqlCeCommand

        If MostraReg = True Or EmPesq = True Then Return

        InfoAlt = True
        BotoesVisible(False) ' Mostra os botões necessários à navegação inicial

        If cmb_Combustivel.SelectedIndex <> -1 Then
            cmd = New SqlCeCommand("", RenvotiaDBCE)

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            cmd.CommandText = "SELECT AuxComb_CustoL, AuxComb_CustoG, " + _
                                "AuxComb_Res FROM Aux_Combustivel " & _
                    "WHERE AuxComb_cod ='" + _
                CType(cmb_Combustivel.Items(cmb_Combustivel.SelectedIndex), _
                                                C_CombosGUID).Codigo.ToString + "'"

            SqlReader = cmd.ExecuteReader()
            While SqlReader.Read()
                If App_Ltr Then
                    txb_CustoLtr.Text = CStr(SqlReader.Item("auxComb_CustoL"))
                Else
                    txb_CustoLtr.Text = CStr(SqlReader.Item("auxComb_CustoG"))
                End If

            End While
            SqlReader.Close()
            RenvotiaDBCE.Close()
        End If

    End Sub

#End Region

#Region " =========================================== FUNÇÕES DE TEXTO DO FORM ===================================================== "

    Public Sub FormIdiomas()
        ' Carrega os textos do form na lingua seleccionada

        ' ----------------------

        Me.Text = LoadResGeral.GetString(AppIdioma + "_Abastec")

        ' Field labels come from both shared and local resources. The unit labels use unprefixed
        ' keys such as "Km" and "Ltr".
        lbl_Veic.Text = LoadResGeral.GetString(AppIdioma + "_Veiculo")
        lbl_Combust.Text = LoadResGlobal.GetString(AppIdioma + "_Combustivel") + ":"
        lbl_Data.Text = LoadResLocal.GetString(AppIdioma + "_Data") + ":"
        lbl_Quant.Text = LoadResLocal.GetString(AppIdioma + "_Quant") + ":"
        chk_Cheio.Text = LoadResLocal.GetString(AppIdioma + "_chk_cheio")
        lbl_Total.Text = LoadResGeral.GetString(AppIdioma + "_Valor") + ":"
        chk_Data.Text = LoadResLocal.GetString(AppIdioma + "_NoDate")
        lbl_Km.Text = LoadResGeral.GetString(AppIdioma + "_Odometro") + ":"

        If App_Km Then
            lbl_Odom.Text = LoadResGeral.GetString("Km")
        Else
            lbl_Odom.Text = LoadResGeral.GetString("Mi")
        End If


        If App_Ltr Then
            lbl_Litros.Text = LoadResGeral.GetString("Ltr")
            lbl_Custo.Text = LoadResLocal.GetString(AppIdioma + "_CustoL") + ":"
        Else
            lbl_Litros.Text = LoadResGeral.GetString("Gal")
            lbl_Custo.Text = LoadResLocal.GetString(AppIdioma + "_CustoG") + ":"

        End If

    End Sub

#End Region

#Region " =========================================== MENUS/TOOLBAR ======================================================== "

    Private Sub mnu_Mostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                Handles mnu_Mostrar.Click
        ' The menu item does the same as the form-view picture.
        pic_Form_Click(Nothing, Nothing)

    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick

        ' The cases follow the order in which ConfigToolbar adds the buttons. Hidden buttons keep
        ' their index, so reordering there means renumbering here.
        Select Case ToolBar1.Buttons.IndexOf(e.Button)

            Case 0 ' Ir para o primeiro registo
                bt_MovFirst_Click(Nothing, Nothing)

            Case 1 ' Ir para o anterior
                bt_MovPrev_Click(Nothing, Nothing)

            Case 2 ' Ir para o seguinte registo
                bt_MovNext_Click(Nothing, Nothing)

            Case 3 ' Ir para o último registo
                bt_MovLast_Click(Nothing, Nothing)

            Case 4 ' espaço
                Return

            Case 5
                bt_Pesquisar_Click(Nothing, Nothing)

            Case 6
                bt_Ok_Click(Nothing, Nothing)

            Case 7
                bt_Cancel_Click(Nothing, Nothing)

            Case 8
                bt_Novo_Click(Nothing, Nothing) ' Botão de um novo registo

            Case 9
                bt_Gravar_Click(Nothing, Nothing) ' Guardar informações

            Case 10
                bt_Apagar_Click(Nothing, Nothing) ' Eliminar registo

            Case 11
                bt_Cancelar_Click(Nothing, Nothing) ' Cancelar alteração

            Case 12 ' Espaço
                Return

            Case 13 ' Mostrar ajuda
                Try
                    ' Opens the help page for the current language, stored beside the application,
                    ' through the shell. A failure is only reported.
                    OpenNETCF.WinAPI.Core.ShellExecute(GetAppPath() & "Abast_" + AppIdioma + ".htm", "")
                Catch Exc As Exception
                    MsgBox(Exc.Message)
                End Try

        End Select


    End Sub

#End Region

#Region " ========================================= INPUTPANEL ENABLE/DISABLE ===================================================== "

    Private Sub txb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_CustoLtr.GotFocus, txb_NKm.GotFocus, _
                                                                            txb_Quantidade.GotFocus, txb_Total.GotFocus

        Try
            ' The soft input panel opens while a numeric box has focus and closes when it loses
            ' focus. Errors numbered 5 are ignored silently, and any other is shown.
            InPanel.Enabled = True
        Catch
            If Err.Number <> 5 Then MsgBox(Err.Description)
        End Try

    End Sub

    Private Sub txb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_CustoLtr.LostFocus, txb_NKm.LostFocus, _
                                                                                      txb_Quantidade.LostFocus, txb_Total.LostFocus

        Try
            InPanel.Enabled = False
        Catch
            If Err.Number <> 5 Then MsgBox(Err.Description)
        End Try

    End Sub

#End Region


    Private Sub dGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dGrid.CurrentCellChanged
        ' Highlights the whole row of the current cell.
        dGrid.Select(dGrid.CurrentCell.RowNumber)
        ' In grid view RegNum follows the grid's row, so Delete and the navigation buttons act on
        ' it. Both this and the counter assume Dt_Grid and Dt_Main hold the same rows.
        If ModoGrid Then RegNum = dGrid.CurrentCell.RowNumber
        ' The counter uses the grid's row and Dt_Main's count, matching MostraRegistos' "n/total"
        ' format.
        lbl_TotalReg.Text = CStr(dGrid.CurrentCell.RowNumber + 1) & "/" & _
                                        CStr(Dt_Main.Rows.Count)
    End Sub

    Private Sub dGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dGrid.MouseDown


    End Sub

    Private Sub ConfigToolbar()

        ToolBar1.Buttons.Add(bt_First)
        ToolBar1.Buttons.Add(bt_Prev)
        ToolBar1.Buttons.Add(bt_Next)
        ToolBar1.Buttons.Add(bt_Last)
        ToolBar1.Buttons.Add(bt_Sep1)
        ToolBar1.Buttons.Add(bt_Pesquisar)
        ToolBar1.Buttons.Add(bt_Ok)
        ToolBar1.Buttons.Add(bt_Cancel)
        ToolBar1.Buttons.Add(bt_New)
        ToolBar1.Buttons.Add(bt_Save)
        ToolBar1.Buttons.Add(bt_Delete)
        ToolBar1.Buttons.Add(bt_Cancelar)
        ToolBar1.Buttons.Add(bt_Sep2)
        ToolBar1.Buttons.Add(bt_Ajuda)

        ' Images index into ImageList1, and bt_Cancel and bt_Cancelar share image 7. The search,
        ' OK, Cancel, Save and Cancelar buttons start hidden and are shown later by HideBts and
        ' BotoesVisible.
        ToolBar1.ImageList = ImageList1

        ' Ir para o primeiro registo
        bt_First.ImageIndex = 0

        ' Ir para o anterior
        bt_Prev.ImageIndex = 1

        ' Ir para o seguinte registo
        bt_Next.ImageIndex = 2

        ' Ir para o último registo
        bt_Last.ImageIndex = 3

        ' Separador
        bt_Sep1.Style = ToolBarButtonStyle.Separator

        ' Botão de pesquisa
        bt_Pesquisar.ImageIndex = 8
        bt_Pesquisar.Visible = False

        ' Botão para avançar com a pesquisa
        bt_Ok.ImageIndex = 9
        bt_Ok.Visible = False

        ' Botão para cancelar a pesquisa
        bt_Cancel.ImageIndex = 7
        bt_Cancel.Visible = False

        ' Botão de um novo registo
        bt_New.ImageIndex = 4

        ' Guardar informações
        bt_Save.ImageIndex = 5
        bt_Save.Visible = False

        ' Eliminar registo
        bt_Delete.ImageIndex = 6

        ' Cancelar alteração
        bt_Cancelar.ImageIndex = 7
        bt_Cancelar.Visible = False

        ' Separador
        bt_Sep2.Style = ToolBarButtonStyle.Separator

        ' Mostrar ajuda
        bt_Ajuda.ImageIndex = 10


    End Sub


End Class
