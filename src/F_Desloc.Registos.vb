' Runs the trip records of one vehicle at a time. Choosing a vehicle in cmb_Veiculo loads its
' description and odometer and counts its non-deleted trips. It then either offers to start a
' first trip or fills Dt_Main and the grid and moves into search mode. Pesquisar turns the filled
' search fields into a WHERE fragment, checks how many rows match, and refills Dt_Main and Filtro
' from it. The input handlers set InfoAlt and switch the buttons to save/cancel through
' BotoesVisible, except while EmPesq is set. SavRegTest uses InfoAlt and RegNovo to decide whether
' to ask before a changed or new record is left.
Imports System.Data.SqlServerCe
Imports System.Data
Imports System.Drawing
Imports System.Text

Partial Public Class F_Desloc
    Inherits System.Windows.Forms.Form

#Region "Mecanismo Registos"

    'Testar se existe registos e pergunta se deseja gravar informação anterior
    Private Function SavRegTest() As Boolean

        Try
            ' Asks only when the record was edited or is new. With neither flag set the function
            ' returns False, the Boolean default.
            If InfoAlt Or RegNovo Then

                Dim resp As Integer

                ' Only Yes and No have their own branches, so Cancel, or any other answer, falls
                ' to the Else branch.
                resp = MsgBox(LoadResGlobal.GetString(AppIdioma & "_SavRegTest"), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question)
                If resp = MsgBoxResult.Yes Then
                    ' On Yes the result is whatever SavInfo returns, so a failed save can still
                    ' report True or False as SavInfo decides.
                    SavRegTest = SavInfo()
                    Disparou = False
                ElseIf resp = MsgBoxResult.No Then
                    ' No discards the edits: the change flags are cleared and the screen is
                    ' rebuilt from the data instead of being saved.
                    InfoAlt = False
                    SavRegTest = False
                    RegNovo = False

                    Disparou = False

                    ' With rows in Dt_Main the current record is shown again, which overwrites the
                    ' unsaved values on screen. With none, the fields are emptied and the editable
                    ' panel is locked.
                    If Dt_Main.Rows.Count > 0 Then
                        MostraRegistos()
                    Else

                        LimpaForm()

                        'Trava escrita no form
                        pnl_Alteravel.Enabled = False

                    End If

                    ' True restores the browse buttons (search, new, delete) and hides save and
                    ' cancel.
                    BotoesVisible(True)

                Else
                    ' Cancel keeps InfoAlt set, so the next check asks again, and returns True so
                    ' the caller knows the record is still open.
                    InfoAlt = True
                    SavRegTest = True
                    Disparou = False

                End If
            End If

        Catch ex As Exception
            ' An error is only shown, and the function then returns its default of False.
            MsgBox(Err.Number & " - " & ErrorToString, MsgBoxStyle.Exclamation)
        End Try

    End Function

#End Region

#Region "Inicialização do Form"

    'Parameters Form Inicialization
    Public Function Iniform() As Boolean

        'Carregar a Combo Veiculo
        CarregarComboGUID("Veiculos", cmb_Veiculo, "ve_Cod", "ve_Matricula", " del =0 ", False, "", "", "ve_Marca", "")

        ' cmb_Veiculo_SelectedIndexChanged treats the last combo item as no vehicle, so the combo
        ' needs more than one item to hold at least one selectable vehicle.
        If cmb_Veiculo.Items.Count > 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    'Esconde butões
    Private Sub HideBts(ByVal Esconder As Boolean)

        ' Esconder True leaves only Ok and Cancel for confirming a search. False brings back
        ' search, expenses and the browse buttons.
        bt_Pesquisar.Visible = Not (Esconder)
        bt_Ok.Visible = Esconder
        bt_Cancel.Visible = Esconder
        bt_Despesas.Visible = Not (Esconder)

        If Esconder Then

            bt_Cancelar.Visible = False
            bt_Save.Visible = False
            bt_New.Visible = False
            bt_Delete.Visible = False

            bt_First.Visible = False
            bt_Prev.Visible = False
            bt_Next.Visible = False
            bt_Last.Visible = False

        Else
            ' In this branch Esconder is False, so Cancelar and Save are hidden while New and
            ' Delete are shown.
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
    ''' ActivarNovo True is the browse state. False is the editing state, where only Save and
    ''' Cancelar are offered.
    ''' </summary>
    Private Sub BotoesVisible(ByRef ActivarNovo As Boolean)

        bt_Pesquisar.Visible = ActivarNovo
        bt_New.Visible = ActivarNovo
        bt_Save.Visible = Not (ActivarNovo)
        bt_Delete.Visible = ActivarNovo
        bt_Cancelar.Visible = Not (ActivarNovo)

    End Sub

#End Region

#Region "Pesquisar"

    ''' <summary>
    ''' Returns 0 when a filtered set was loaded, 1 when there were no criteria or the user dropped
    ''' an empty result, and 2 when the user accepted zero matches. Each criterion is appended with
    ''' a trailing " AND ", which is cut off before use.
    ''' </summary>
    Private Function Pesquisar() As Int16

        Dim sblQuerie As New StringBuilder

        ShowWaitCursor(True)

        ' When chk_Data is checked, both dates are left out of the search.
        If Not (chk_Data.Checked) Then

            If dtp_DataIni.Value.ToString <> "" Then
                sblQuerie.Append(MainTable)
                sblQuerie.Append(".de_DataIni ='")
                ' Dates are written as month-day-year text literals and compared for equality with
                ' the stored columns.
                sblQuerie.Append(Format(dtp_DataIni.Value, "MM-dd-yyyy"))
                sblQuerie.Append("' AND ")
            End If

            If dtp_DataFim.Value.ToString <> "" Then
                sblQuerie.Append(MainTable)
                sblQuerie.Append(".de_DataFim ='")
                sblQuerie.Append(Format(dtp_DataFim.Value, "MM-dd-yyyy"))
                sblQuerie.Append("' AND ")
            End If

        End If

        If txb_Viagem.Text.Trim <> "" Then
            sblQuerie.Append(MainTable)
            sblQuerie.Append(".de_Viagem LIKE '%")
            ' Commas become dots and single quotes are doubled, so text such as a'b is sent as
            ' a''b and stays inside the SQL literal.
            sblQuerie.Append(Replace(Replace(txb_Viagem.Text.Trim, ",", "."), "'", "''"))
            sblQuerie.Append("%' AND ")
        End If

        If txb_IniKm.Text <> "" Then
            sblQuerie.Append(MainTable)
            ' App_Km chooses between the kilometre columns and the mile columns. The same choice
            ' is made for the end and total criteria below.
            If App_Km Then
                sblQuerie.Append(".de_KmIni =")
            Else
                sblQuerie.Append(".de_MilesIni =")
            End If
            ' Str always writes a dot as the decimal separator, whatever the locale, which keeps
            ' the SQL number valid.
            sblQuerie.Append(Str(GetPureValue(txb_IniKm.Text)))
            sblQuerie.Append(" AND ")
        End If

        If txb_FimKm.Text <> "" Then
            sblQuerie.Append(MainTable)
            If App_Km Then
                sblQuerie.Append(".de_KmFim =")
            Else
                sblQuerie.Append(".de_MilesFim =")
            End If
            sblQuerie.Append(Str(GetPureValue(txb_FimKm.Text)))
            sblQuerie.Append(" AND ")
        End If

        ' The total is matched against the difference between the end and start columns, not
        ' against a stored column.
        If txb_TotalKm.Text <> "" Then
            sblQuerie.Append(MainTable)
            If App_Km Then
                sblQuerie.Append(".de_KmFim - " & MainTable & ".de_KmIni =")
            Else
                sblQuerie.Append(".de_MilesFim - " & MainTable & ".de_MilesIni =")
            End If
            sblQuerie.Append(Str(GetPureValue(txb_TotalKm.Text)))
            sblQuerie.Append(" AND ")
        End If

        If txb_Notas.Text.Trim <> "" Then
            sblQuerie.Append(MainTable)
            sblQuerie.Append(".de_Obs LIKE '%")
            sblQuerie.Append(Replace(Replace(txb_Notas.Text.Trim, ",", "."), "'", "''"))
            sblQuerie.Append("%' AND ")
        End If

        ShowWaitCursor(False)

        ' With no criteria the vehicle's full query in strAdp_Main, set when the vehicle was
        ' chosen, is restored and reloaded from the first record.
        If sblQuerie.Length = 0 Then
            Filtro = ""
            Pesquisar = 1

            If RenvotiaDBCE.State = ConnectionState.Closed Then
                RenvotiaDBCE.Open()
            End If

            'Define SelectCommand
            Adp_Main.SelectCommand.CommandText = strAdp_Main

            Dt_Main.Rows.Clear()
            Adp_Main.Fill(Dt_Main)

            RegNum = 0
            MostraRegistos()

            ' Leaving here skips the Try block below, so its Finally (closing the connection and
            ' clearing InfoAlt) does not run on this path.
            Exit Function
        End If

        Try
            ' Mid with Length - 4 drops the final "AND " and keeps a trailing space. For example
            ' "x AND " becomes "x ". The vehicle code comes from the selected combo item.
            Dim cmdProc As New SqlCeCommand("", RenvotiaDBCE)

            'Define SelectCommand
            cmdProc.CommandText = "SELECT COUNT(1) FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "' AND " & Mid(sblQuerie.ToString, 1, sblQuerie.Length - 4)


            If RenvotiaDBCE.State = ConnectionState.Closed Then
                RenvotiaDBCE.Open()
            End If

            'Numero de registos correspondentes à pesquisa
            If cmdProc.ExecuteScalar = 0 Then
                ' With no matches, No cancels the search through bt_Cancelar_Click. Yes only
                ' restores the full query text and clears Filtro, and Dt_Main is not refilled
                ' here.
                If MsgBox(LoadResGeral.GetString(AppIdioma & "_result"), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                    Pesquisar = 1
                    bt_Cancelar_Click(Nothing, Nothing)
                Else

                    If RenvotiaDBCE.State = ConnectionState.Closed Then
                        RenvotiaDBCE.Open()
                    End If

                    'Define SelectCommand
                    Adp_Main.SelectCommand.CommandText = strAdp_Main

                    Filtro = ""
                    Pesquisar = 2

                End If
            Else
                'Define SelectCommand
                Adp_Main.SelectCommand.CommandText = "SELECT * FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "' AND " & Mid(sblQuerie.ToString, 1, sblQuerie.Length - 4) & MainTableSort

                ' Filtro keeps its leading " AND ", so CarregarGrid can append it directly after
                ' its own vehicle condition.
                Filtro = " AND " & Mid(sblQuerie.ToString, 1, sblQuerie.Length - 4)

                Dt_Main.Rows.Clear()
                Adp_Main.Fill(Dt_Main)

                ' The filtered set is shown from its first row.
                RegNum = 0

                MostraRegistos()

                Pesquisar = 0

            End If

            ShowWaitCursor(False)

        Catch SQLex As SqlCeException
            'Tratar de erros Open Database
            ShowWaitCursor(False)
            MsgBox(SQLex.NativeError & "-" & SQLex.Message, MsgBoxStyle.Critical)
        Catch ex As Exception
            ShowWaitCursor(False)
            MsgBox(Err.Number & " - " & ex.Message, MsgBoxStyle.Critical)
        Finally

            ' Runs on both the success and error paths of the Try. Clearing InfoAlt means values
            ' typed into search fields do not count as record edits.
            RenvotiaDBCE.Close()

            InfoAlt = False

        End Try

    End Function

#End Region

#Region "Carregar DataGrid"

    ''' <summary>
    ''' Builds the grid query with column names taken from language resources. The Filtro parameter
    ''' hides the form field of the same name, so callers pass the filter in explicitly.
    ''' </summary>
    Private Sub CarregarGrid(ByVal Filtro As String)

        Dim Campos As String
        Try

            'Nome do Odometro
            If App_Km Then
                ' Campos starts as Nothing, which & treats as empty, so it ends up as ",
                ' ROUND(...) AS name" and fits between the other columns.
                Campos = Campos & ", ROUND(de_KmFim, 0) AS " & LoadResLocal.GetString(AppIdioma & "_OdomGrid")
            Else
                Campos = Campos & ", ROUND(de_MilesFim, 0) AS " & LoadResLocal.GetString(AppIdioma & "_OdomGrid")
            End If


            ' CONVERT style 3 gives dd/mm/yy and style 108 gives hh:mi:ss. COALESCE shows a space
            ' instead of NULL notes.
            Adp_Grid = New SqlCeDataAdapter("SELECT CONVERT(nvarchar(12), de_DataIni, 3) AS " & LoadResGeral.GetString(AppIdioma & "_Data") & ", de_Viagem AS " & LoadResGlobal.GetString(AppIdioma & "_Viagem") & Campos & ", CONVERT(nvarchar(12), de_horasIni, 108) AS " & LoadResLocal.GetString(AppIdioma & "_Hora") & ", COALESCE (de_Obs, ' ') AS " & LoadResGeral.GetString(AppIdioma & "_Nota") & " FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "'" & Filtro & " " & MainTableSort, RenvotiaDBCE)

            ' The table is cleared first so rows from an earlier vehicle or filter do not pile up.
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

        Catch SQLex As SqlCeException
            'Tratar de erros Open Database
            ShowWaitCursor(False)
            MsgBox(SQLex.NativeError & " - " & SQLex.Message, MsgBoxStyle.Critical)
        Catch ex As Exception
            ShowWaitCursor(False)
            MsgBox(Err.Number & " - " & ex.Message, MsgBoxStyle.Critical)
        Finally

            ' The connection is closed on every path, so callers must not depend on it staying
            ' open after this method.
            RenvotiaDBCE.Close()

        End Try

    End Sub

#End Region

#Region "Escolha de Veículo"

    'Seleccionou um carro
    Private Sub cmb_Veiculo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_Veiculo.SelectedIndexChanged

        ' Picking the last, non-vehicle item resets the index to -1. That raises this event again,
        ' and the clearing branch runs.
        If cmb_Veiculo.SelectedIndex <> -1 Then
            If cmb_Veiculo.SelectedIndex = cmb_Veiculo.Items.Count - 1 Then
                cmb_Veiculo.SelectedIndex = -1
            End If
        End If

        If cmb_Veiculo.SelectedIndex = -1 Or cmb_Veiculo.SelectedIndex = cmb_Veiculo.Items.Count - 1 Then

            lbl_Veiculo.Text = ""
            lbl_TotalReg.Text = ""

            LimpaForm()

            'Esvazia memmorias
            Dt_Main.Clear()
            Dt_Grid.Clear()

            'Trava escrita no form
            pnl_Alteravel.Enabled = False

        Else

            ' Saved for Pesquisar, which uses it to go back to all of this vehicle's trips.
            strAdp_Main = "SELECT * FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "' " & MainTableSort
            ' A search left open on the previous vehicle ends here, so a first trip of this one is
            ' not entered with the search fields locked.
            If EmPesq Then bt_Cancel_Click(Nothing, Nothing)


            ShowWaitCursor(True)

            'Escreve informação do veículo carregado

            Dim cmdProc As New SqlCeCommand("", RenvotiaDBCE)
            Dim rdr As SqlCeDataReader

            If RenvotiaDBCE.State = ConnectionState.Closed Then
                RenvotiaDBCE.Open()
            End If

            cmdProc.CommandText = "SELECT ve_Marca + ' ' + ve_Modelo AS Carro, ve_Km, ve_Miles FROM Veiculos WHERE Veiculos.del=0 AND ve_cod ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "'"

            ' If more than one row came back, the last one read would set the label and odometer.
            ' If none comes back, both keep their earlier values.
            rdr = cmdProc.ExecuteReader

            While rdr.Read
                lbl_Veiculo.Text = CStr(rdr("Carro"))
                If App_Km Then
                    Odometro = CDbl(rdr("ve_km"))
                Else
                    Odometro = CDbl(rdr("ve_Miles"))
                End If
            End While
            rdr.Close()

            ' Closed here and reopened inside the Try, so the count query below runs under its
            ' error handling.
            RenvotiaDBCE.Close()


            Try

                If RenvotiaDBCE.State = ConnectionState.Closed Then
                    RenvotiaDBCE.Open()
                End If

                'Numero de registos correspondentes à pesquisa
                'Define SelectCommand
                Adp_Main.SelectCommand = New SqlCeCommand("SELECT COUNT(1) FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "'", RenvotiaDBCE)

                ' The count comes back as an object and is read through its text form.
                ' The vehicle has no trips yet, so the user chooses between leaving it and
                ' starting a first trip.
                If GetPureValue(Adp_Main.SelectCommand.ExecuteScalar.ToString) <= 0 Then


                    ShowWaitCursor(False)

                    ' No deselects the vehicle and hides search. Setting the index to -1 runs this
                    ' handler again, which clears the form and tables.
                    If MsgBox(SubstituirTexto(LoadResGeral.GetString(AppIdioma & "_Zero"), Me.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
                        'Fechar a ligação à base de dados
                        RenvotiaDBCE.Close()

                        bt_Pesquisar.Visible = False
                        cmb_Veiculo.SelectedIndex = -1

                        InfoAlt = False

                        Exit Sub
                    End If

                    'Esvazia memmorias
                    Dt_Main.Clear()

                    'Prepara o dadapter para receber dados
                    Adp_Main.SelectCommand = New SqlCeCommand("SELECT * FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "' " & MainTableSort, RenvotiaDBCE)

                    ' The command builder creates the insert, update and delete commands from this
                    ' SELECT * query, so Adp_Main can write Dt_Main changes back.
                    Bldr_Main = New SqlCeCommandBuilder(Adp_Main)

                    Filtro = ""
                    CarregarGrid(Filtro)

                    ' This still works after CarregarGrid closed the connection, because a data
                    ' adapter opens a closed connection for the fill and closes it again
                    ' afterwards.
                    Adp_Main.Fill(Dt_Main)

                    ' The key set on MainTableKeys lets rows in Dt_Main be found and updated by
                    ' key.
                    Dt_Main.PrimaryKey = New DataColumn() {Dt_Main.Columns(MainTableKeys)}

                    pnl_Alteravel.Enabled = True

                    'Fechar a ligação à base de dados
                    RenvotiaDBCE.Close()

                    If ModoGrid Then
                        pic_Grelha_Click(Nothing, Nothing)
                    End If

                    ' A vehicle with no trips goes straight into entering a new one.
                    bt_Novo_Click(Nothing, Nothing)

                Else

                    'Esvazia memmorias
                    Dt_Main.Clear()

                    'Prepara o dadapter para receber dados
                    Adp_Main.SelectCommand = New SqlCeCommand("SELECT * FROM Deslocacoes WHERE del=0 AND de_Veiculo ='" & CType(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "' " & MainTableSort, RenvotiaDBCE)

                    Bldr_Main = New SqlCeCommandBuilder(Adp_Main)

                    Adp_Main.Fill(Dt_Main)

                    Dt_Main.PrimaryKey = New DataColumn() {Dt_Main.Columns(MainTableKeys)}

                    ' The vehicle's first trip becomes the current record.
                    RegNum = 0


                    ' The grid shows all of this vehicle's trips, as Dt_Main does, not a filter left
                    ' by a search on the previous vehicle.
                    Filtro = ""
                    CarregarGrid(Filtro)
                    pnl_Alteravel.Enabled = True

                    ' Outside grid mode, loading ends by switching into search mode.
                    If ModoGrid = False Then
                        bt_Pesquisar_Click(Nothing, Nothing)
                    End If

                End If

                ShowWaitCursor(False)

            Catch SQLex As SqlCeException
                'Tratar de erros Open Database
                ShowWaitCursor(False)
                MsgBox(SQLex.NativeError & " - " & SQLex.Message, MsgBoxStyle.Critical)
            Catch ex As Exception
                ShowWaitCursor(False)
                MsgBox(Err.Number & " - " & ex.Message, MsgBoxStyle.Critical)
            Finally

                ' The Finally closes the connection whether loading worked or failed.
                RenvotiaDBCE.Close()

            End Try

        End If


    End Sub

    'Tenta gravar antes de alterar veículo
    Private Sub cmb_Veiculo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_Veiculo.GotFocus
        ' Gives the user a chance to save or drop edits before choosing another vehicle. Both
        ' outcomes simply end the handler.
        If SavRegTest() Then Exit Sub

    End Sub

#End Region

#Region "EventosControlo"

    Private Sub chk_Servico_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Servico.Click
        ' In search mode the fields hold search criteria, so changes do not mark the record as
        ' edited.
        If EmPesq Then Exit Sub

        InfoAlt = True

        BotoesVisible(False)

    End Sub

    Private Sub dtp_Data_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_DataIni.ValueChanged, dtp_DataFim.ValueChanged
        If EmPesq Then Exit Sub

        ' Only the first change switches the buttons. Later changes find InfoAlt already set.
        If Not (InfoAlt) Then
            InfoAlt = True
            BotoesVisible(False)
        End If

        ' Focus moves to chk_Data after each date change.
        chk_Data.Focus()
    End Sub

    Private Sub UpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDown_HoraIni.ValueChanged, UpDown_HoraFim.ValueChanged, UpDown_MinFim.ValueChanged, UpDown_MinIni.ValueChanged
        If EmPesq Then Exit Sub

        If Not (InfoAlt) Then
            InfoAlt = True
            BotoesVisible(False)
        End If

    End Sub

    ''' <summary>
    ''' TextChanged also catches values typed into the spin boxes that ValueChanged may not report
    ''' yet.
    ''' </summary>
    Private Sub UpDown_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpDown_HoraIni.TextChanged, UpDown_HoraFim.TextChanged, UpDown_MinFim.TextChanged, UpDown_MinIni.TextChanged
        If EmPesq Then Exit Sub

        If Not (InfoAlt) Then
            InfoAlt = True
            BotoesVisible(False)
        End If

    End Sub

    'Atualiza Total Viagem Km / Miles
    Private Sub txb_IniKm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_IniKm.KeyUp
        If EmPesq Then Exit Sub

        If txb_IniKm.Text.Trim <> "" And txb_FimKm.Text.Trim <> "" Then
            ' KeyUp runs after the key is applied, so the total uses the current text. For
            ' example, start 1200 and end 1350 give 150, and an end below the start gives 0.
            txb_TotalKm.Text = CInt(GetPureValue(txb_FimKm.Text) - GetPureValue(txb_IniKm.Text))

            If CInt(txb_TotalKm.Text) < 0 Then
                txb_TotalKm.Text = 0
            End If
        End If

    End Sub

    Private Sub txb_FimKm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_FimKm.KeyUp
        If EmPesq Then Exit Sub

        If txb_IniKm.Text.Trim <> "" And txb_FimKm.Text.Trim <> "" Then
            txb_TotalKm.Text = CInt(GetPureValue(txb_FimKm.Text) - GetPureValue(txb_IniKm.Text))

            If CInt(txb_TotalKm.Text) < 0 Then
                txb_TotalKm.Text = 0
            End If
        End If

    End Sub

    Private Sub txb_TotalKm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_TotalKm.KeyUp
        If EmPesq Then Exit Sub

        If txb_IniKm.Text.Trim <> "" And txb_TotalKm.Text.Trim <> "" Then
            ' Works the other way round: end = start + total, so start 1200 and total 150 set the
            ' end to 1350.
            txb_FimKm.Text = CInt(GetPureValue(txb_IniKm.Text) + GetPureValue(txb_TotalKm.Text))
        End If

    End Sub


    'Textboxs max 7 nr
    Private Sub txb_Max7_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_FimKm.KeyPress, txb_IniKm.KeyPress
        Dim txb_Obj As TextBox = sender

        ' Only the digits 0 to 9 (codes 48 to 57) and backspace (code 8) pass. Any other key beeps
        ' and is swallowed.
        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And Not (Asc(e.KeyChar) = 8) Then
            Beep()
            e.Handled = True
        Else

            ' The length is checked before the key is added, so at 7 characters an eighth digit is
            ' refused but backspace still works.
            If txb_Obj.Text.Length >= 7 And Not (Asc(e.KeyChar) = 8) Then
                Beep()
                e.Handled = True

            Else

                ' In search mode digits can still be typed, but they do not mark the record as
                ' changed.
                If EmPesq Then Exit Sub
                InfoAlt = True

                BotoesVisible(False)

            End If

        End If

    End Sub

    'Textboxs max 255 char
    Private Sub txbMax255_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Notas.KeyPress
        Dim txb_Obj As TextBox = sender

        ' Any character is accepted up to 255. At that length only backspace gets through.
        If txb_Obj.Text.Length >= 255 And Not (Asc(e.KeyChar) = 8) Then
            Beep()
            e.Handled = True
        Else

            If EmPesq Then Exit Sub
            InfoAlt = True

            BotoesVisible(False)

        End If

    End Sub

    'Textboxs max 100 char
    Private Sub txbMax100_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Viagem.KeyPress
        Dim txb_Obj As TextBox = sender

        ' Same rule as for notes, with a limit of 100 characters for the trip name.
        If txb_Obj.Text.Length >= 100 And Not (Asc(e.KeyChar) = 8) Then
            Beep()
            e.Handled = True
        Else

            If EmPesq Then Exit Sub
            InfoAlt = True

            BotoesVisible(False)

        End If

    End Sub


#End Region

End Class
