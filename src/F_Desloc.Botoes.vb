' Drives the buttons and view modes of a form that keeps trip records for the vehicle chosen in
' cmb_Veiculo. It covers record navigation, new, delete, cancel, save, switching between the grid
' and the editable panel, opening expenses for a record, and a search mode. The handlers share
' form state: RegNum is the current row index into Dt_Main, ModoGrid marks the grid view, InfoAlt
' and RegNovo mark an edit or a new record, and EmPesq marks search mode. Nearly every handler
' first requires a vehicle to be selected and stops when SavRegTest returns True. An empty Dt_Main
' always leads to the same Yes/No prompt: No closes the connection and clears the vehicle choice,
' and Yes starts a new record.
Partial Public Class F_Desloc
    Inherits System.Windows.Forms.Form

#Region "Form_Load"
    Private Sub Form_Load(ByVal sender As Object, _
                          ByVal e As System.EventArgs) Handles MyBase.Load

        ' The wait cursor wraps the whole setup and is switched off at the end.
        ShowWaitCursor(True)
        BotoesVisible(True)
        FormIdiomas()  'Configuração da interface devido à linguagem

        ' The editable panel stays disabled until bt_Novo_Click enables it, so no field can be
        ' typed into before a record exists.
        pnl_Alteravel.Enabled = False
        ' -1 means no vehicle is selected, and every vehicle check in the handlers below tests for
        ' that value, so no action runs until the user picks one.
        cmb_Veiculo.SelectedIndex = -1
        lbl_TotalReg.Text = ""
        lbl_Veiculo.Text = ""
        dGrid.DataSource = Dt_Grid
        dGrid.HeaderForeColor = System.Drawing.Color.Black
        ' The handler is kept in a field and alternates row colours: even rows get RoyalBlue with
        ' white text and odd rows get white.
        handler = New DataGridEvenOddHandler(dGrid)
        handler.EvenRowColor = Color.RoyalBlue
        handler.OddRowColor = Color.White
        handler.EvenRowTextColor = Color.White
        ' The search button is hidden at start and is shown only by pic_Form_Click when it
        ' displays an existing record.
        bt_Pesquisar.Visible = False

        ShowWaitCursor(False)
    End Sub
#End Region

#Region "Form_Closing"
    Private Sub Form_Closing(ByVal sender As Object, _
                             ByVal e As System.ComponentModel.CancelEventArgs) _
                             Handles Me.Closing

        ' While Disparou is True the close is refused outright, with no save prompt.
        If Disparou = True Then
            e.Cancel = True
            Exit Sub
        End If

        ' A True result from SavRegTest means the form must stay open, so the close is cancelled
        ' and the form is refreshed and brought back to the front; on False InfoAlt is reset
        ' before the form closes.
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

#Region "Botões Navegar"

    ''' <summary>
    ''' Moves to the first record, row 0 of Dt_Main. The same guard, empty-table and display steps
    ''' are used by the other three navigation handlers.
    ''' </summary>
    Private Sub bt_MovFirst_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs)

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        ' When SavRegTest returns True navigation stops, so pending edits are dealt with before
        ' RegNum changes.
        If SavRegTest() = True Then Exit Sub '           Sav.Informações


        If Dt_Main.Rows.Count = 0 Then
            ' The "_Zero" text is passed through SubstituirTexto with the form title before it is
            ' shown.
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
                ' No gives up on this vehicle: the connection is closed, search is hidden and the
                ' selection is cleared, so every handler refuses to act until a vehicle is picked
                ' again.
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
            Else
                ' Yes starts a new record; in grid mode pic_Grelha_Click runs first and clears
                ' Dt_Grid, because Dt_Main is empty.
                If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                bt_Novo_Click(Nothing, Nothing)
            End If
        Else '        Ainda há registos

            ' The old row is unselected before RegNum changes; afterwards its index would be lost
            ' and the grid would keep it highlighted.
            dGrid.UnSelect(RegNum)
            RegNum = 0

            ' In grid mode moving the grid cursor is enough, while in form mode MostraRegistos
            ' loads the fields from row RegNum.
            If ModoGrid = True Then
               dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves to the last record.
    ''' </summary>
    Private Sub bt_MovLast_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs)

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If SavRegTest() = True Then Exit Sub '           Sav.Informações


        If Dt_Main.Rows.Count = 0 Then
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
            Else
                If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                bt_Novo_Click(Nothing, Nothing)
            End If
        Else '        Ainda há registos

            dGrid.UnSelect(RegNum)
            ' The last index is one less than the count, for example 5 rows give RegNum 4.
            RegNum = Dt_Main.Rows.Count - 1

            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves one record forward without passing the end.
    ''' </summary>
    Private Sub bt_MovNext_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs)

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If SavRegTest() = True Then Exit Sub '           Sav.Informações


        If Dt_Main.Rows.Count = 0 Then
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
            Else
                If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                bt_Novo_Click(Nothing, Nothing)
            End If
        Else '        Ainda há registos

            dGrid.UnSelect(RegNum)
            ' The index is capped at the last row: with 5 rows, RegNum 4 becomes 5 and is set back
            ' to 4, so Next on the last record stays there.
            RegNum += 1
            If RegNum >= Dt_Main.Rows.Count - 1 Then _
            RegNum = Dt_Main.Rows.Count - 1

            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves one record back without passing the start.
    ''' </summary>
    Private Sub bt_MovPrev_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs)

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If SavRegTest() = True Then Exit Sub '           Sav.Informações

        If Dt_Main.Rows.Count = 0 Then
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
            Else
                If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
                bt_Novo_Click(Nothing, Nothing)
            End If
        Else '        Ainda há registos

            dGrid.UnSelect(RegNum)
            RegNum -= 1
            ' The index is kept at 0 or above: on the first record RegNum becomes -1 and is set
            ' back to 0.
            If RegNum <= 0 Then RegNum = 0

            If ModoGrid = True Then
                dGrid.CurrentRowIndex = RegNum
            Else
                MostraRegistos()
            End If
        End If
    End Sub

#End Region

#Region "Novo Registo"
    ''' <summary>
    ''' Prepares the panel for a new trip record. Other handlers also call it directly when the
    ''' table is empty and the user accepts the prompt.
    ''' </summary>
    Private Sub bt_Novo_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs)

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If SavRegTest() = True Then Exit Sub '           Sav.Informações

        ShowWaitCursor(True)

        ' pic_Form_Click clears ModoGrid before it can call back into this method when the grid is
        ' empty, so that nested call does not loop back here.
        If ModoGrid = True Then pic_Form_Click(Nothing, Nothing)
        LimpaForm()

        ' RegNovo makes bt_Apagar_Click and bt_Despesas_Click refuse to act; bt_Cancelar_Click and
        ' bt_Pesquisar_Click clear both flags.
        RegNovo = True
        InfoAlt = True
        pnl_Alteravel.Enabled = True
        ' The record counter is blanked, because the new record has no position in Dt_Main yet.
        lbl_TotalReg.Text = ""

        ' Start and end default to today's date and the current hour and minute, and the start
        ' kilometres come from Odometro.
        dtp_DataIni.Value = Today
        dtp_DataFim.Value = Today
        UpDown_HoraIni.Value = TimeOfDay.Hour
        UpDown_MinIni.Value = TimeOfDay.Minute
        UpDown_HoraFim.Value = TimeOfDay.Hour
        UpDown_MinFim.Value = TimeOfDay.Minute
        txb_IniKm.Text = Odometro
        txb_Viagem.Focus()

        ' The buttons are hidden while the record is edited; bt_Cancelar_Click shows them again
        ' with BotoesVisible(True).
        BotoesVisible(False)
        ShowWaitCursor(False)
    End Sub
#End Region

#Region "Bot Apagar"
    ''' <summary>
    ''' Marks the current record as deleted after the user confirms, reloads both tables and shows
    ''' the record before it.
    ''' </summary>
    Private Sub bt_Apagar_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs)


        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        ' A record being entered is not a row of Dt_Main at RegNum, so there is nothing to delete.
        If RegNovo = True Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_RegNovo"), MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), _
                   MsgBoxStyle.Exclamation, Nothing)
            RenvotiaDBCE.Close()
            bt_Pesquisar.Visible = False
            cmb_Veiculo.SelectedIndex = -1
            InfoAlt = False
            Exit Sub
        End If

        ' DefaultButton2 makes No the default answer, so pressing Enter does not delete.
        If MsgBox(LoadResGlobal.GetString(AppIdioma & "_Apagar"), MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, Nothing) = MsgBoxResult.No Then Exit Sub

        ShowWaitCursor(True)
        Try

            ' The connection is opened only when it is closed, so an open connection is reused.
            If RenvotiaDBCE.State = ConnectionState.Closed Then _
            RenvotiaDBCE.Open()

            'Apagar Registo Tabela
            Dim DelCmd As New SqlServerCe.SqlCeCommand( _
                           "Update Deslocacoes SET " & _
                           "del=1, upd=0, ins=0 WHERE de_Cod = ?", RenvotiaDBCE)
            ' The row is matched on the key column MainTableKeys of row RegNum, passed as the
            ' positional "?" parameter.
            DelCmd.Parameters.Add(New SqlServerCe.SqlCeParameter("de_Cod", _
                           Dt_Main.Rows(RegNum).Item(MainTableKeys)))

            ' The row is not removed: the update only sets del to 1 and clears the upd and ins
            ' marks.
            DelCmd.ExecuteNonQuery()


            ' Both tables are cleared and refilled from their adapters so the grid and the form
            ' match the database after the update.
            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

            If Dt_Main.Rows.Count > 0 Then

                RenvotiaDBCE.Close()

                ' Moving back one row shows the record that came before the deleted one: after
                ' deleting row 3 of 5, 4 rows remain and RegNum goes from 3 to 2; deleting row 0
                ' stays on 0.
                bt_MovPrev_Click(Nothing, Nothing)

                ' The counter is one-based, for example RegNum 2 of 4 rows shows "3/4".
                lbl_TotalReg.Text = CStr(RegNum + 1) & _
                              "/" & Dt_Main.Rows.Count

            Else
                If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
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

        Catch exCE As SqlServerCe.SqlCeException
            ShowWaitCursor(False)
            ' Each catch turns the wait cursor off before showing the error number and message, so
            ' a failure does not leave the cursor busy.
            MsgBox(Err.Number & " - " & exCE.Message, MsgBoxStyle.Critical, Nothing)

        Catch ex As Exception
            ShowWaitCursor(False)
            MsgBox(Err.Number & " - " & ex.Message, MsgBoxStyle.Critical, Nothing)
        End Try

    End Sub
#End Region

#Region "Cancelar Alterações"
    ''' <summary>
    ''' Discards the edit in form view by reloading the current record. In grid view it does
    ''' nothing.
    ''' </summary>
    Private Sub bt_Cancelar_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs)
        If ModoGrid = True Then Exit Sub

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        ' Both flags are cleared before anything else, so the later calls into bt_Novo_Click or
        ' MostraRegistos start from a clean state.
        InfoAlt = False
        RegNovo = False

        If Dt_Main.Rows.Count = 0 Then
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
                Exit Sub
            End If
            If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
            bt_Novo_Click(Nothing, Nothing)
        Else

            BotoesVisible(True)
            ' MostraRegistos reloads the fields from row RegNum, which discards whatever was
            ' typed.
            MostraRegistos()
            ShowWaitCursor(False)
        End If

    End Sub
#End Region

#Region "Gravar quando está em Modo Form"
    ''' <summary>
    ''' Saves from form view through SavInfo; the pnl_Grelha test makes it do nothing while the grid
    ''' is shown.
    ''' </summary>
    Private Sub bt_Gravar_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs)

        If pnl_Grelha.Visible = True Then Exit Sub

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        SavInfo()
    End Sub
#End Region

#Region "Botões para Ver"
    ''' <summary>
    ''' Switches from the grid to the editable panel and shows the grid's current record there.
    ''' </summary>
    Private Sub pic_Form_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles pic_Form.Click
        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        ShowWaitCursor(True)
        ModoGrid = False

        pnl_Alteravel.Visible = True
        pnl_Grelha.Visible = False
        pic_Form.Visible = False
        pic_Grelha.Visible = True

        ' With an empty grid there is nothing to show, so a new record is started instead.
        If Dt_Grid.Rows.Count = 0 Then
            bt_Novo_Click(Nothing, Nothing)
        Else
            ' RegNum is taken from the grid cursor so the form shows the same record the grid had
            ' selected.
            RegNum = dGrid.CurrentRowIndex
            bt_Pesquisar.Visible = True
            MostraRegistos()
        End If

        ShowWaitCursor(False)
    End Sub

    ''' <summary>
    ''' Switches to the grid view after pending edits are handled and after any search is ended.
    ''' </summary>
    Private Sub pic_Grelha_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles pic_Grelha.Click

        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If SavRegTest() = True Then Exit Sub '           Sav.Informações

        ' Leaving search mode needs the user's consent; No keeps the form view and search, and Yes
        ' ends the search through bt_Cancel_Click.
        If EmPesq = True Then
            If MsgBox(LoadResGeral.GetString(AppIdioma & "_TiraPesq"), _
               MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then Exit Sub
            bt_Cancel_Click(Nothing, Nothing)
        End If
        ' The grid is cleared when Dt_Main is empty and otherwise reloaded through CarregarGrid
        ' with the current Filtro.
        If Dt_Main.Rows.Count = 0 Then
            Dt_Grid.Clear()
        Else : CarregarGrid(Filtro)
        End If
        ShowWaitCursor(True)
        pnl_Alteravel.Visible = False
        pnl_Grelha.Visible = True
        pic_Form.Visible = True
        pic_Grelha.Visible = False
        InPanel.Enabled = False
        ' The search button is hidden in grid view, since search runs only in the form panel.
        bt_Pesquisar.Visible = False
        ModoGrid = True

        ShowWaitCursor(False)
    End Sub

#End Region

#Region "Manutenção de Registos"

    ''' <summary>
    ''' Opens the expenses form for the current trip, and only for a record that already exists.
    ''' </summary>
    Private Sub bt_Despesas_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles bt_Despesas.Click
        'Caso não esteja seleccionado nenhum veiculo
        If cmb_Veiculo.SelectedIndex = -1 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemVeic"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        ' Expenses are refused while a new record is being entered.
        If RegNovo = True Then
            MsgBox(LoadResLocal.GetString(AppIdioma & "_New"), _
                   MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End If

        If SavRegTest() = True Then Exit Sub '           Sav.Informações

        If Dt_Main.Rows.Count = 0 Then
            If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Nothing) = MsgBoxResult.No Then
                RenvotiaDBCE.Close()
                bt_Pesquisar.Visible = False
                cmb_Veiculo.SelectedIndex = -1
                InfoAlt = False
                Exit Sub
            End If
            If ModoGrid = True Then pic_Grelha_Click(Nothing, Nothing)
            bt_Novo_Click(Nothing, Nothing)
        Else

            ShowWaitCursor(True)


            Dim DespesasFrm As New F_Despesas
            ' In grid mode the record is the grid's current row, so RegNum is taken from the grid
            ' first.
            If pnl_Grelha.Visible = True Then _
            RegNum = dGrid.CurrentRowIndex

            ' The expenses form gets the trip key as a Guid, its start and end dates and its
            ' de_Viagem text, and is shown only when Iniform returns True.
            If DespesasFrm.Iniform(CType(Dt_Main.Rows(RegNum).Item(MainTableKeys), Guid), CType(Dt_Main.Rows(RegNum).Item("de_DataIni"), Date), CType(Dt_Main.Rows(RegNum).Item("de_DataFim"), Date), CStr(Dt_Main.Rows(RegNum).Item("de_Viagem"))) Then DespesasFrm.Show()

            ShowWaitCursor(False)
        End If


    End Sub

    ''' <summary>
    ''' Puts the form panel into search mode: the fields are cleared, edit flags are reset and
    ''' EmPesq is set.
    ''' </summary>
    Public Sub bt_Pesquisar_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs)

        If SavRegTest() = True Then Exit Sub '           Sav.Informações


        ShowWaitCursor(True)
        LimpaForm()
        InfoAlt = False
        RegNovo = False
        EmPesq = True

        txb_Viagem.Focus()
        chk_Data.Visible = True
        pic_SearchMode.Visible = True
        ' The time, service and total-km controls are disabled during search; bt_Ok_Click and
        ' bt_Cancel_Click enable the same set again.
        UpDown_HoraIni.Enabled = False
        UpDown_MinIni.Enabled = False
        UpDown_HoraFim.Enabled = False
        UpDown_MinFim.Enabled = False
        chk_Servico.Enabled = False
        txb_TotalKm.Enabled = False
        txb_TotalKm.ReadOnly = True
        ' HideBts(True) swaps the buttons for the search ones; HideBts(False) in bt_Ok_Click and
        ' bt_Cancel_Click reverses it.
        HideBts(True)
        ShowWaitCursor(False)

    End Sub
    ''' <summary>
    ''' Confirms the search when search mode is on, and otherwise only restores the buttons.
    ''' </summary>
    Private Sub bt_Ok_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs)

        If EmPesq = True Then

            ' Pesquisar's result decides the mode. On 0 and 1 search mode ends and the record
            ' Pesquisar showed stays at RegNum. On 2 the fields are cleared and search mode
            ' stays.
            Select Case Pesquisar()
                Case 0
                    EmPesq = False
                    chk_Data.Visible = False
                    pic_SearchMode.Visible = False
                    UpDown_HoraIni.Enabled = True
                    UpDown_MinIni.Enabled = True
                    UpDown_HoraFim.Enabled = True
                    UpDown_MinFim.Enabled = True
                    chk_Servico.Enabled = True
                    txb_TotalKm.Enabled = True
                    txb_TotalKm.ReadOnly = False
                Case 1
                    EmPesq = False
                    chk_Data.Visible = False
                    pic_SearchMode.Visible = False
                    UpDown_HoraIni.Enabled = True
                    UpDown_MinIni.Enabled = True
                    UpDown_HoraFim.Enabled = True
                    UpDown_MinFim.Enabled = True
                    chk_Servico.Enabled = True
                    txb_TotalKm.Enabled = True
                    txb_TotalKm.ReadOnly = False
                Case 2
                    LimpaForm()
                    txb_Viagem.Focus()
                    chk_Data.Visible = True
                    pic_SearchMode.Visible = True
                    UpDown_HoraIni.Enabled = False
                    UpDown_MinIni.Enabled = False
                    UpDown_HoraFim.Enabled = False
                    UpDown_MinFim.Enabled = False
                    chk_Servico.Enabled = False
                    txb_TotalKm.Enabled = False
                    txb_TotalKm.ReadOnly = True
                    ' Leaving here skips HideBts(False), so the search buttons stay up for another
                    ' try.
                    Exit Sub
            End Select
        End If
        ' Also runs when EmPesq is False, so OK outside search mode only restores the normal
        ' buttons.
        HideBts(False)
    End Sub

    ''' <summary>
    ''' Leaves search mode without searching and restores the buttons.
    ''' </summary>
    Private Sub bt_Cancel_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs)

        If EmPesq = True Then
            EmPesq = False
            chk_Data.Visible = False
            pic_SearchMode.Visible = False
            UpDown_HoraIni.Enabled = True
            UpDown_MinIni.Enabled = True
            UpDown_HoraFim.Enabled = True
            UpDown_MinFim.Enabled = True
            chk_Servico.Enabled = True
            txb_TotalKm.Enabled = True
            txb_TotalKm.ReadOnly = False
            ' MostraRegistos shows row RegNum again, replacing the search criteria typed into the
            ' fields.
            MostraRegistos()
        End If

        HideBts(False)
    End Sub

#End Region
End Class
