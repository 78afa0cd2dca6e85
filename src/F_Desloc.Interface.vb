' Handles input and layout for the trip form: keypress filters and validators for two-digit hour
' and minute entry, localized captions, a main panel that slides up or down when the soft input
' panel opens, and a toolbar whose button clicks go to form handlers by position. Keypress
' handlers share the EmPesq and InfoAlt flags, so the first real edit outside search mode marks
' the record as changed and calls BotoesVisible(False). Buttons must be added in ConfigToolbar in
' the same order that ToolBar1_ButtonClick numbers them.
Option Strict On
Option Explicit On

Imports System.Windows.forms
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Public Class F_Desloc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Accepts only the digits 0 to 9 and backspace, and allows at most two characters, before
    ''' treating the keystroke as an edit of the record.
    ''' </summary>
    Private Sub txb_NotDecMax2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim txb_Obj As TextBox = CType(sender, TextBox)
        ' Codes 48 to 57 are the digits and 8 is backspace: typing '7' (55) passes, while 'a' (97)
        ' beeps and is swallowed.
        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And Asc(e.KeyChar) <> 8 Then
            Beep()
            e.Handled = True
            Exit Sub
        End If
        ' With "12" already in the box, typing '3' is refused, but backspace still goes through so
        ' the value can be shortened.
        If txb_Obj.Text.Length >= 2 And Asc(e.KeyChar) <> 8 Then
            Beep()
            e.Handled = True
            Exit Sub
        End If
        ' In search mode keystrokes are only filtered and never count as changes to the record.
        If EmPesq = True Then
            Exit Sub
        End If
        ' Only the first change flips InfoAlt and hides the buttons; later keystrokes find InfoAlt
        ' already True and do nothing more.
        If InfoAlt = False Then
            InfoAlt = True
            BotoesVisible(False)
        End If
    End Sub

    ''' <summary>
    ''' Empty text is allowed. Otherwise the value must lie in 0 to 23, or the spinner is reset to
    ''' the current hour and focus is held there by cancelling validation.
    ''' </summary>
    Private Sub UpDown_Hora_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UpDown_HoraIni.Validating, UpDown_HoraFim.Validating
        Dim UpDown_Obj As NumericUpDown = CType(sender, NumericUpDown)
        If UpDown_Obj.Text.Trim = "" Then Exit Sub
        ' If CInt fails on non-numeric text, the empty Catch swallows the error and validation
        ' passes.
        Try
            If CInt(UpDown_Obj.Text) < 0 OrElse CInt(UpDown_Obj.Text) > 23 Then
                MsgBox(LoadResGlobal.GetString(AppIdioma & "_Hour"), MsgBoxStyle.Exclamation)
                UpDown_Obj.Text = CStr(TimeOfDay.Hour)
                UpDown_Obj.Focus()
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the hour check with the range 0 to 59, resetting to the current minute when the
    ''' value is out of range.
    ''' </summary>
    Private Sub UpDown_Min_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UpDown_MinFim.Validating, UpDown_MinIni.Validating
        Dim UpDown_Obj As NumericUpDown = CType(sender, NumericUpDown)
        If UpDown_Obj.Text.Trim = "" Then Exit Sub
        Try
            If CInt(UpDown_Obj.Text) < 0 OrElse CInt(UpDown_Obj.Text) > 59 Then
                MsgBox(LoadResGlobal.GetString(AppIdioma & "_Minute"), MsgBoxStyle.Exclamation)
                UpDown_Obj.Text = CStr(TimeOfDay.Minute)
                UpDown_Obj.Focus()
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same two-digit filter to the four time spinners. Values such as "99" can still
    ''' be typed and are then rejected by the Validating handlers above.
    ''' </summary>
    Private Sub UpDown_NotDecMax2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UpDown_HoraIni.KeyPress, UpDown_HoraFim.KeyPress, UpDown_MinFim.KeyPress, UpDown_MinIni.KeyPress
        Dim UpDown_Obj As NumericUpDown = CType(sender, NumericUpDown)
        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And Asc(e.KeyChar) <> 8 Then
            Beep()
            e.Handled = True
            Exit Sub
        End If
        If UpDown_Obj.Text.Length >= 2 And Asc(e.KeyChar) <> 8 Then
            Beep()
            e.Handled = True
            Exit Sub
        End If
        'Mudanças no conteudo da grid
        If EmPesq = True Then
            Exit Sub
        End If
        If InfoAlt = False Then
            InfoAlt = True
            BotoesVisible(False)
        End If
    End Sub

    ''' <summary>
    ''' Resource keys are formed as the language code plus a suffix, read from the general, local or
    ''' global resource sets. Date, hour and odometer captions are each used for both the start and
    ''' end labels, with a colon added.
    ''' </summary>
    Public Sub FormIdiomas()
        Me.Text = LoadResGeral.GetString(AppIdioma & "_Deslocacoes")
        lbl_Veic.Text = LoadResGeral.GetString(AppIdioma & "_Veiculo")
        Me.lbl_Inicio.Text = LoadResLocal.GetString(AppIdioma & "_Inicio")
        Me.lbl_Fim.Text = LoadResLocal.GetString(AppIdioma & "_Fim")
        Me.lbl_Data.Text = LoadResLocal.GetString(AppIdioma & "_Data") & ":"
        Me.lbl_Data2.Text = LoadResLocal.GetString(AppIdioma & "_Data") & ":"
        Me.lbl_Hora.Text = LoadResLocal.GetString(AppIdioma & "_Hora") & ":"
        Me.lbl_Hora2.Text = LoadResLocal.GetString(AppIdioma & "_Hora") & ":"
        Me.lbl_Viagem.Text = LoadResGlobal.GetString(AppIdioma & "_Viagem") & ":"
        chk_Servico.Text = LoadResLocal.GetString(AppIdioma & "_Servico")
        Me.lbl_Obs.Text = LoadResGeral.GetString(AppIdioma & "_Nota") & ":"
        Me.lbl_km.Text = LoadResGeral.GetString(AppIdioma & "_Odometro") & ":"
        Me.lbl_km2.Text = LoadResGeral.GetString(AppIdioma & "_Odometro") & ":"
        Me.chk_Data.Text = LoadResLocal.GetString(AppIdioma & "_NoDate")

        ' The odometer unit labels use the keys "Km" or "Mi" without a language prefix, chosen by
        ' App_Km.
        If App_Km Then
            lbl_odom.Text = LoadResGeral.GetString("Km")
            lbl_OdomFim.Text = LoadResGeral.GetString("Km")
        Else
            lbl_odom.Text = LoadResGeral.GetString("Mi")
            lbl_OdomFim.Text = LoadResGeral.GetString("Mi")
        End If
    End Sub

    ''' <summary>
    ''' Moves the panel up 88 pixels only from the top position, so repeated calls never move it
    ''' further, then shows only the Down arrow.
    ''' </summary>
    Private Sub pic_Up_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.pnl_Principal.Location.Y = 0 Then Me.pnl_Principal.Top = -88
        bt_Down.Visible = True
        bt_Up.Visible = False
    End Sub

    ''' <summary>
    ''' Reverses pic_Up_Click: the panel returns to 0 only from -88, and only the Up arrow stays
    ''' visible.
    ''' </summary>
    Private Sub pic_Down_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.pnl_Principal.Location.Y = -88 Then Me.pnl_Principal.Top = 0
        bt_Down.Visible = False
        bt_Up.Visible = True
    End Sub

    ''' <summary>
    ''' When the soft input panel opens, the scrollable area shrinks to the visible desktop height
    ''' minus 26. If focus is in one of the lower fields (notes, end odometer, end time or total
    ''' distance), the panel slides up so that field is not covered; otherwise it slides down.
    ''' </summary>
    Private Sub InPanel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InPanel.EnabledChanged
        Try
            If Me.InPanel.Enabled = True Then
                Me.pnl_Alteravel.Height = Me.InPanel.VisibleDesktop.Size.Height - 26 'Esta aqui por causa do Tlm
                If txb_Notas.Focused = True OrElse txb_FimKm.Focused = True OrElse UpDown_HoraFim.Focused = True OrElse UpDown_MinFim.Focused = True OrElse Me.txb_TotalKm.Focused = True Then
                    pic_Up_Click(Nothing, Nothing)
                Else
                    pic_Down_Click(Nothing, Nothing)
                End If
                bt_Sep2.Visible = True
            Else
                Me.pnl_Alteravel.Height = 278
                Me.pnl_Principal.Top = 0
                bt_Up.Visible = False
                bt_Down.Visible = False
                bt_Sep2.Visible = False
            End If
        Catch
            If Err.Number <> 5 Then 'para evitar a saida dum form em que foi executado o InputPanel.Enabled-
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Focus in any text box or time spinner opens the soft input panel, which triggers
    ''' InPanel_EnabledChanged to lay out the panel.
    ''' </summary>
    Private Sub txb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Notas.GotFocus, txb_TotalKm.GotFocus, txb_FimKm.GotFocus, txb_IniKm.GotFocus, txb_Viagem.GotFocus, UpDown_HoraIni.GotFocus, UpDown_HoraFim.GotFocus, UpDown_MinFim.GotFocus, UpDown_MinIni.GotFocus
        Try
            InPanel.Enabled = True
        Catch
            If Err.Number <> 5 Then 'para evitar a saida dum form em que foi executado o InputPanel.Enabled-
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Losing focus closes the input panel, which takes the InPanel_EnabledChanged branch that
    ''' restores the full layout.
    ''' </summary>
    Private Sub txb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Notas.LostFocus, txb_TotalKm.LostFocus, txb_FimKm.LostFocus, txb_IniKm.LostFocus, txb_Viagem.LostFocus, UpDown_HoraIni.LostFocus, UpDown_HoraFim.LostFocus, UpDown_MinFim.LostFocus, UpDown_MinIni.LostFocus
        Try
            InPanel.Enabled = False
        Catch
            If Err.Number <> 5 Then 'para evitar a saida dum form em que foi executado o InputPanel.Enabled-
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    Private Sub mnu_Mostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Mostrar.Click
        pic_Form_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The case numbers are the positions in which ConfigToolbar adds the buttons; positions 4 and
    ''' 12 are separators and do nothing. Reordering or inserting buttons there means renumbering
    ''' these cases.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        Select Case ToolBar1.Buttons.IndexOf(e.Button)
            Case 0 : bt_MovFirst_Click(Nothing, Nothing)
            Case 1 : bt_MovPrev_Click(Nothing, Nothing)
            Case 2 : bt_MovNext_Click(Nothing, Nothing)
            Case 3 : bt_MovLast_Click(Nothing, Nothing)
            Case 4
            Case 5 : bt_Pesquisar_Click(Nothing, Nothing)
            Case 6 : bt_Ok_Click(Nothing, Nothing)
            Case 7 : bt_Cancel_Click(Nothing, Nothing)
            Case 8 : bt_Novo_Click(Nothing, Nothing)
            Case 9 : bt_Gravar_Click(Nothing, Nothing)
            Case 10 : bt_Apagar_Click(Nothing, Nothing)
            Case 11 : bt_Cancelar_Click(Nothing, Nothing)
            Case 12 'separador
            Case 13 : pic_Up_Click(Nothing, Nothing)
            Case 14 : pic_Down_Click(Nothing, Nothing)
            Case 15 ' Ajuda
                Try
                    ' The help page path is the application path, then "Desloc_", the language
                    ' code and ".htm", so each language opens its own page.
                    OpenNETCF.WinAPI.Core.ShellExecute(GetAppPath() & "Desloc_" & AppIdioma & ".htm", "")
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
        End Select
    End Sub

    Private Sub dGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dGrid.CurrentCellChanged
        ' Selects the whole current row, and keeps RegNum in step with it only while the form is
        ' in grid mode.
        dGrid.Select(dGrid.CurrentCell.RowNumber)
        If ModoGrid Then RegNum = dGrid.CurrentCell.RowNumber
        ' Shows the 1-based position over the total row count; the third row of ten shows "3/10".
        lbl_TotalReg.Text = CStr(dGrid.CurrentCell.RowNumber + 1) & "/" & CStr(Dt_Main.Rows.Count)
    End Sub

    ''' <summary>
    ''' The order of these Add calls fixes the indices that ToolBar1_ButtonClick dispatches on.
    ''' Image indices refer to ImageList1, and bt_Cancel and bt_Cancelar share image 7.
    ''' </summary>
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
        ToolBar1.Buttons.Add(bt_Up)
        ToolBar1.Buttons.Add(bt_Down)
        ToolBar1.Buttons.Add(bt_Ajuda)
        ToolBar1.ImageList = ImageList1
        Me.bt_First.ImageIndex = 0
        Me.bt_Prev.ImageIndex = 1
        Me.bt_Next.ImageIndex = 2
        Me.bt_Last.ImageIndex = 3
        Me.bt_Sep1.Style = ToolBarButtonStyle.Separator
        ' Search, OK, Cancel, Save and Cancelar start hidden; only navigation, New, Delete and
        ' Help show at first.
        Me.bt_Pesquisar.ImageIndex = 8
        Me.bt_Pesquisar.Visible = False
        Me.bt_Ok.ImageIndex = 9
        Me.bt_Ok.Visible = False
        Me.bt_Cancel.ImageIndex = 7
        Me.bt_Cancel.Visible = False
        Me.bt_New.ImageIndex = 4
        Me.bt_Save.ImageIndex = 5
        Me.bt_Save.Visible = False
        Me.bt_Delete.ImageIndex = 6
        Me.bt_Cancelar.ImageIndex = 7
        Me.bt_Cancelar.Visible = False
        Me.bt_Sep2.Style = ToolBarButtonStyle.Separator
        ' The Up and Down arrows start hidden; InPanel_EnabledChanged and the pic_Up/pic_Down
        ' handlers decide which one is visible.
        bt_Up.ImageIndex = 12
        bt_Up.Visible = False
        bt_Down.ImageIndex = 11
        bt_Down.Visible = False
        bt_Ajuda.ImageIndex = 10
    End Sub
End Class
