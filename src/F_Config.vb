' Edits the application settings kept in a SQL Server CE database through the shared connection
' RenvotiaDBCE: the distance and volume units, the price of five fuels, and the list of
' intervention types. Loading reads the unit globals, fills the intervention list and the price
' boxes, then clears the change flags. SavRegTest runs whenever the tab changes, a list item is
' chosen or the form closes; it asks whether to save pending changes, and on Yes calls SavInfo,
' which validates, writes units and prices, then reloads everything. Intervention edits go through
' four toolbar buttons (new, save, delete, cancel) whose visibility AlterVisible switches between
' browse and edit modes.
Imports System.Data.SqlServerCe

Public Class F_Config

    ''' <summary>
    ''' Strings for this form, looked up by AppIdioma followed by a suffix; title and message texts
    ''' come from LoadResGeral and LoadResGlobal instead.
    ''' </summary>
    Public LoadResLocal As System.Resources.ResourceManager

    Dim InfoAlt As Boolean 'Se houve alterações para os combustíveis ou opções
    Dim RegNovo As Boolean 'Se Estou a criar um régisto de uma ficha ou outro  (para validar)
    Dim IntervAlt As Boolean 'Se houve alterações para o tipo de intervenção existentes 
    ''' <summary>
    ''' Holds "I" while the intervention tab is showing and "O" otherwise; it is set only in
    ''' Tabs_SelectedIndexChanged, and the new, save and delete handlers act only when it is "I".
    ''' </summary>
    Dim SelectTab As String 'Selects the actual tab selected to know which combos's to change
    ''' <summary>
    ''' True while SavRegTest's question box is open, so a Closing raised meanwhile is cancelled,
    ''' not processed twice.
    ''' </summary>
    Dim Disparou As Boolean

    Public Sub New()
        MyBase.New()

        'Esta chamada é necessária pelo Windows Form Designer.
        InitializeComponent()

        ' The resource base name is resolved in the assembly that holds this form.
        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_ConfigRes", _
                    Me.GetType().Module.Assembly)
        ' Must follow InitializeComponent, because it adds the designer-created buttons to
        ' ToolBar1 and fixes their indices 0 to 3.
        ConfigToolbar()
    End Sub

#Region " Methods "

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowWaitCursor(True)
        FormIdiomas()

        ' Units shown on the radio buttons come from the globals, not the database directly.
        If App_Km = True Then
            rb_Km.Checked = True
        Else
            rb_Milhas.Checked = True
        End If
        If App_Ltr = True Then
            rb_Litros.Checked = True
        Else
            rb_Galoes.Checked = True
        End If

        'Itens de Intervenção
        CarregarInterv()

        ' Replaces the "selected/count" text CarregarInterv wrote with a bare count, e.g. 3 items
        ' give "3" and an empty list gives "".
        If lst_Intervencao.Items.Count = 0 Then
            lbl_TotalReg.Text = ""
        Else
            lbl_TotalReg.Text = CStr(lst_Intervencao.Items.Count())
        End If

        'Combustíveis
        CarregarCusto()

        ' Cleared last so the form opens with nothing pending to save.
        InfoAlt = False

        ' Selecting the first tab is what lets Tabs_SelectedIndexChanged set SelectTab and the
        ' toolbar when the index actually changes.
        Tabs.SelectedIndex = 0

        ShowWaitCursor(False)

    End Sub

    Private Sub Configuracoes_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If Disparou Then e.Cancel = True : Exit Sub 'Para evitar que seja efectuada outra gravação ou outra verificação
        ' SavRegTest returns a Byte: 0 when nothing is pending, the answer was No or the save
        ' worked; a True stored in it becomes 255. Not 0 is nonzero, so the close proceeds; Not
        ' 255 is 0, so it is cancelled.
        If (Not SavRegTest()) Then 'Se não for cancelado o registo
            ' SavInfo writes only units and prices, so a pending intervention text is written here
            ' before the form goes away.
            If IntervAlt Then
                bt_Gravar_Click(Nothing, Nothing)
            End If
            InfoAlt = False
            e.Cancel = False
        Else
            e.Cancel = True
            ' Keeps the form on screen after the close was refused.
            Me.Refresh()
            Me.Show()
        End If
    End Sub

    ''' <summary>
    ''' Clears the box for a new description; RegNovo makes the next save an INSERT instead of an
    ''' UPDATE.
    ''' </summary>
    Private Sub bt_Novo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If SelectTab = "I" Then
            txb_Interv.Text = "" : txb_Interv.Visible = True : txb_Interv.Focus()
        End If
        RegNovo = True
        Call AlterVisible(False)
    End Sub

    ''' <summary>
    ''' Writes the text box to Aux_TipInterv as a new row or a rename, depending on RegNovo; blank
    ''' text skips the database but still hides the box and reloads.
    ''' </summary>
    Private Sub bt_Gravar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If SelectTab = "I" Then
            If txb_Interv.Text.Trim <> "" Then

                Try
                    Dim QuerieSQLCE As New SqlCeCommand
                    QuerieSQLCE.Connection = RenvotiaDBCE

                    If RegNovo Then
                        ' Each straight quote becomes an acute accent so the text cannot end the
                        ' SQL string literal, e.g. "Driver's seat" is stored as "Driver´s seat";
                        ' Ins=1 marks the row as inserted.
                        QuerieSQLCE.CommandText = "INSERT INTO Aux_TipInterv (AuxTI_Desc,Ins) VALUES ('" & _
                        Replace(txb_Interv.Text.Trim, "'", "´") & "',1)"
                    Else
                        ' An update needs the item shown in the box (its Tag), which the list may
                        ' have left already; with none, the general Catch shows the message.
                        QuerieSQLCE.CommandText = "UPDATE Aux_TipInterv SET AuxTI_Desc='" & _
                         Replace(txb_Interv.Text.Trim, "'", "´") & _
                         "', Upd=1 WHERE AuxTI_Cod='" & _
                         CType(txb_Interv.Tag, C_CombosGUID).Codigo.ToString & "'"
                    End If
                    ' Opened only if closed; the Finally block closes it whatever happens.
                    If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
                    QuerieSQLCE.ExecuteNonQuery()
                    ' The flags are cleared only after the statement succeeds, so after an error
                    ' the edit stays pending and the next SavRegTest asks again.
                    RegNovo = False
                    IntervAlt = False
                Catch querieException As SqlCeException
                    MsgBox(querieException.NativeError & " - " & querieException.Message _
                    & vbLf & vbLf & querieException.Source, _
                    MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
                Finally
                    RenvotiaDBCE.Close()
                End Try
            End If

            ' Reloading brings in the new or renamed item.
            txb_Interv.Visible = False
            CarregarInterv()
        End If

        Call AlterVisible(True)
    End Sub

    ''' <summary>
    ''' Drops the edit without writing it: the box is hidden and both edit flags are cleared.
    ''' </summary>
    Private Sub bt_Cancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        txb_Interv.Visible = False
        RegNovo = False
        IntervAlt = False
        AlterVisible(True)
    End Sub

    ''' <summary>
    ''' Soft-deletes the selected intervention type after a Yes to the confirmation, unless
    ''' RevTipInterv still has live rows (del=0) using its code.
    ''' </summary>
    Private Sub bt_Apagar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If SelectTab = "I" Then
            If lst_Intervencao.SelectedIndex = -1 Then Exit Sub
            If (MsgBox(LoadResGlobal.GetString(AppIdioma & "_Apagar"), _
                       MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = _
                       MsgBoxResult.Yes) Then
                Try

                    Dim QuerieSQLCE As SqlCeCommand
                    Try
                        QuerieSQLCE = New SqlCeCommand( _
                                     "Select COUNT(1) from RevTipInterv WHERE del=0 AND rti_Interv ='" & CType _
                                    (lst_Intervencao.Items(lst_Intervencao.SelectedIndex), C_CombosGUID).Codigo.ToString _
                                     & "'", RenvotiaDBCE)
                        If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()


                        ' ExecuteScalar returns an Object, compared late-bound with 0; any count
                        ' above 0 blocks the delete.
                        If QuerieSQLCE.ExecuteScalar > 0 Then 'The intervencao is associated with documents
                            MsgBox(LoadResGlobal.GetString(AppIdioma & "_Interv"), MsgBoxStyle.Information)
                            ' Closed here as well as in the outer Finally, since Exit Sub leaves
                            ' before the reload.
                            RenvotiaDBCE.Close()
                            Exit Sub
                        End If


                        ' The same command object is reused with new text; setting del=1 hides the
                        ' row because CarregarInterv loads only del=0 rows.
                        QuerieSQLCE.CommandText = "UPDATE Aux_TipInterv SET del=1 WHERE AuxTI_Cod = '" & CType(lst_Intervencao.Items(lst_Intervencao.SelectedIndex), C_CombosGUID).Codigo.ToString & "'"
                        QuerieSQLCE.ExecuteNonQuery()
                        lst_Intervencao.SelectedIndex = -1
                        txb_Interv.Visible = False
                    Catch querieException As SqlCeException
                        MsgBox(querieException.NativeError & " - " & querieException.Message _
                        & vbLf & vbLf & querieException.Source, _
                        MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
                    End Try

                Finally
                    RenvotiaDBCE.Close()
                End Try
                CarregarInterv()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns True when validation refuses or an update throws, False otherwise; an early True
    ''' from Validar skips both the writes and the reload.
    ''' </summary>
    Private Function SavInfo() As Boolean

        ShowWaitCursor(True)
        If Validar() = True Then Return True

        Dim ConvQuerieSQLCE As New SqlCeCommand
        ConvQuerieSQLCE.Connection = RenvotiaDBCE
        'Actualizar Km, milhas, litros e galões 
        Try
            ' Opens without checking the state, so the connection must be closed on entry, as the
            ' other methods leave it through their Finally blocks.
            RenvotiaDBCE.Open()

            ' CInt of a Boolean gives -1 for True and 0 for False, so choosing kilometres stores
            ' -1 and miles 0; the statement has no WHERE, so every App_Config row is updated.
            ConvQuerieSQLCE.CommandText = "UPDATE App_Config SET AppCon_KmMil = " & _
             CInt(rb_Km.Checked) & ", AppCon_LitGal = " & _
             CInt(rb_Litros.Checked) & ", AppCon_Idioma= '" & AppIdioma & "', upd=1"
            ConvQuerieSQLCE.ExecuteNonQuery()

            ' App_Ltr is still the unit the boxes were loaded in, so here the boxes hold per-litre
            ' prices: each goes to AuxComb_CustoL unchanged and through Conversoes code 4 into
            ' AuxComb_CustoG.
            If App_Ltr Then

                ' CSng parses with the current culture and CStr writes back the same way, then
                ' DecSep becomes "." for SQL, e.g. with DecSep "," the text "1,45" becomes "1.45".
                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                 Replace(CStr(CSng(CEmpty(txb_Super.Text, "0"))), DecSep, ".") & _
                 ", AuxComb_CustoG = " & _
                 Replace(CStr(Conversoes(4, CSng(CEmpty(txb_Super.Text, "0")))), DecSep, ".") & _
                 ", upd=1 WHERE AuxComb_Res = 0"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(CSng(CEmpty(txb_95.Text, "0"))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(Conversoes(4, CSng(CEmpty(txb_95.Text, "0")))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 1"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(CSng(CEmpty(txb_98.Text, "0"))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(Conversoes(4, CSng(CEmpty(txb_98.Text, "0")))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 2"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(CSng(CEmpty(txb_Gasoleo.Text, "0"))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(Conversoes(4, CSng(CEmpty(txb_Gasoleo.Text, "0")))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 3"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(CSng(CEmpty(txb_GPL.Text, "0"))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(Conversoes(4, CSng(CEmpty(txb_GPL.Text, "0")))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 4"
                ConvQuerieSQLCE.ExecuteNonQuery()

            Else
                ' The AuxComb_Res codes written here must match the Aux_Combustiveis members
                ' CarregarCusto compares against, or prices land in the wrong boxes.
                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(Conversoes(3, CSng(CEmpty(txb_Super.Text, "0")))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(CSng(CEmpty(txb_Super.Text, "0"))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 0"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(Conversoes(3, CSng(CEmpty(txb_95.Text, "0")))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(CSng(CEmpty(txb_95.Text, "0"))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 1"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(Conversoes(3, CSng(CEmpty(txb_98.Text, "0")))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(CSng(CEmpty(txb_98.Text, "0"))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 2"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(Conversoes(3, CSng(CEmpty(txb_Gasoleo.Text, "0")))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(CSng(CEmpty(txb_Gasoleo.Text, "0"))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 3"
                ConvQuerieSQLCE.ExecuteNonQuery()

                ConvQuerieSQLCE.CommandText = "UPDATE Aux_Combustivel SET AuxComb_CustoL = " & _
                              Replace(CStr(Conversoes(3, CSng(CEmpty(txb_GPL.Text, "0")))), DecSep, ".") & _
                              ", AuxComb_CustoG = " & _
                              Replace(CStr(CSng(CEmpty(txb_GPL.Text, "0"))), DecSep, ".") & _
                              ", upd=1 WHERE AuxComb_Res = 4"
                ConvQuerieSQLCE.ExecuteNonQuery()

            End If

        Catch querieException As SqlCeException
            MsgBox(querieException.NativeError & " - " & querieException.Message _
            & vbLf & vbLf & querieException.Source, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
            ' SavInfo returns True when Validar refused or an update threw; otherwise it keeps the default
            ' False, and SavRegTest passes that on so a failed save keeps the form open.
            SavInfo = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical)
            SavInfo = True
        Finally
            RenvotiaDBCE.Close()
        End Try

        ' Also runs after an update threw, so the boxes then show what the database holds, not
        ' what was typed.
        VerConfig()
        ' The boxes and their label follow the unit just saved, so a later save stores them in it.
        FormIdiomas()
        CarregarCusto()
        InfoAlt = False

        ' Puts back the New and Delete buttons, indices 0 and 2.
        ToolBar1.Buttons(0).Visible = True
        ToolBar1.Buttons(2).Visible = True

        ShowWaitCursor(False)

    End Function

    'Verifica se as infor. dos combus. 
    ' e das interv. foram alteradas. 
    ' Verifica se é para gravar
    ' Devolve o valor do MsgBox 
    Private Function SavRegTest() As Byte 'Devolver um byte para se poder devolver e fechar if

        ' Holds the MsgBox answer compared against MsgBoxResult values.
        Dim Resp As Integer
        ' With no pending change the function returns its default 0 without asking.
        If InfoAlt OrElse IntervAlt Then
            ' Raised before the question box so a close request arriving while it is open is
            ' cancelled.
            Disparou = True
            'Alterações foram efectuadas.
            'Save confirmation. Gravar alterações?            
            Resp = MsgBox(LoadResGlobal.GetString(AppIdioma & "_SavRegTest"), _
               MsgBoxStyle.YesNoCancel Or MsgBoxStyle.OKOnly Or MsgBoxStyle.Question)
            If Resp = MsgBoxResult.Yes Then 'Gravar
                ' SavInfo's Boolean is stored in the Byte, True as 255, so a failed save stops the
                ' caller just like Cancel.
                SavRegTest = SavInfo()
                Disparou = False
            ElseIf Resp = MsgBoxResult.No Then 'Não gravar
                ' Both flags are dropped; typed values stay in the boxes until the next reload.
                InfoAlt = False
                IntervAlt = False
                SavRegTest = False
                Disparou = False
            Else 'cancelar
                ' Only InfoAlt is forced True, which is enough for the next check to ask again.
                InfoAlt = True
                SavRegTest = True
                Disparou = False
            End If
        End If
    End Function

    ' ******************************
    ' * Carregar interv.e ocusto do combustível Aux_TipInterv 
    ' ******************************

    Private Sub CarregarInterv()
        ShowWaitCursor(True)
        ' Loads only rows with del=0, shown by their description.
        CarregarLstGUID("Aux_TipInterv", lst_Intervencao, "AuxTI_Cod", "AuxTI_Desc", " del =0 ", "", "")
        ' No selection after a reload gives e.g. "0/4" for four items.
        lbl_TotalReg.Text = CStr(lst_Intervencao.SelectedIndex + 1) & "/" & CStr(lst_Intervencao.Items.Count())
        ShowWaitCursor(False)
    End Sub

    ''' <summary>
    ''' Fills each price box from its Aux_Combustivel row, per litre when App_Ltr is True and per
    ''' gallon otherwise, rounded to two places.
    ''' </summary>
    Private Sub CarregarCusto()
        Dim QuerieDataReader As SqlCeDataReader
        Dim QuerieSQLCostCE As New SqlCeCommand("Select * from Aux_Combustivel", RenvotiaDBCE)

        ShowWaitCursor(True)
        ' Opens without a state check, so the connection must be closed on entry.
        RenvotiaDBCE.Open()

        QuerieDataReader = QuerieSQLCostCE.ExecuteReader

        While QuerieDataReader.Read
            ' Rows whose AuxComb_Res matches no case are skipped.
            Select Case QuerieDataReader("AuxComb_Res")
                Case Aux_Combustiveis.Super
                    If App_Ltr Then
                        ' Rounding then CStr in the current culture, e.g. 1.456 becomes "1.46", or
                        ' "1,46" where the separator is a comma.
                        txb_Super.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoL")), 2))
                    Else
                        txb_Super.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoG")), 2))
                    End If
                Case Aux_Combustiveis.c95
                    If App_Ltr Then
                        txb_95.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoL")), 2))
                    Else
                        txb_95.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoG")), 2))
                    End If
                Case Aux_Combustiveis.c98
                    If App_Ltr Then
                        txb_98.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoL")), 2))
                    Else
                        txb_98.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoG")), 2))
                    End If
                Case Aux_Combustiveis.Gasoleo
                    If App_Ltr Then
                        txb_Gasoleo.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoL")), 2))
                    Else
                        txb_Gasoleo.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoG")), 2))
                    End If
                Case Aux_Combustiveis.GPL
                    If App_Ltr Then txb_GPL.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoL")), 2)) Else txb_GPL.Text = CStr(Math.Round(CDbl(QuerieDataReader("AuxComb_CustoG")), 2))
            End Select
        End While
        QuerieDataReader.Close()
        RenvotiaDBCE.Close()
        ShowWaitCursor(False)
    End Sub

    ''' <summary>
    ''' True gives browse mode (New and Delete shown), False gives edit mode (Save and Cancel
    ''' shown).
    ''' </summary>
    Private Sub AlterVisible(ByRef ActivarNovo As Boolean)
        ToolBar1.Buttons(0).Visible = ActivarNovo
        ToolBar1.Buttons(1).Visible = Not (ActivarNovo)
        ToolBar1.Buttons(2).Visible = ActivarNovo
        ToolBar1.Buttons(3).Visible = Not (ActivarNovo)
    End Sub

    ''' <summary>
    ''' Returns True when any price box is blank, after beeping and listing the blank fields;
    ''' SavInfo then stops without writing.
    ''' </summary>
    Private Function Validar() As Boolean

        Dim Obrig As String
        Dim Val As Boolean
        Obrig = ""
        ' Checked in order 95, 98, Gasoleo, GPL, Super, so focus ends on the last blank one in
        ' that order.
        If txb_95.Text.Trim = "" Then Obrig = Obrig & LoadResGlobal.GetString(AppIdioma & "_95") & ", " : Val = True : txb_95.Focus()
        If txb_98.Text.Trim = "" Then Obrig = Obrig & LoadResGlobal.GetString(AppIdioma & "_98") & ", " : Val = True : txb_98.Focus()
        If txb_Gasoleo.Text.Trim = "" Then Obrig = Obrig & LoadResGlobal.GetString(AppIdioma & "_Gasoleo") & ", " : Val = True : txb_Gasoleo.Focus()
        If txb_GPL.Text.Trim = "" Then Obrig = Obrig & LoadResGlobal.GetString(AppIdioma & "_GPL") & ", " : Val = True : txb_GPL.Focus()
        If txb_Super.Text.Trim = "" Then Obrig = Obrig & LoadResGlobal.GetString(AppIdioma & "_Super") & ", " : Val = True : txb_Super.Focus()

        ' Drops the trailing ", ", e.g. with the 98 and GPL boxes blank the message lists their
        ' two names separated by one comma.
        If Len(Obrig) > 0 Then Obrig = Mid(Obrig, 1, Len(Obrig) - 2)

        If Val = True Then
            Beep()
            Beep()
            ' The wait cursor SavInfo turned on is cleared before the message, since SavInfo
            ' returns right after.
            ShowWaitCursor(False)
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_Obrig") & " " & Obrig, MsgBoxStyle.Information)
        End If
        Return Val
    End Function

    ''' <summary>
    ''' Any click on a unit option marks the settings as changed, even if the option was already
    ''' checked.
    ''' </summary>
    Private Sub rb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rb_Km.Click, rb_Milhas.Click, rb_Litros.Click, rb_Galoes.Click
        InfoAlt = True
    End Sub

    Private Sub txb_Dec_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_95.KeyPress, txb_98.KeyPress, txb_Gasoleo.KeyPress, txb_GPL.KeyPress, txb_Super.KeyPress
        Dim txb As TextBox = CType(sender, TextBox)
        ' Accepts digits (codes 48 to 57), backspace (8) and the first character of DecSep; other
        ' keys beep and are discarded.
        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And _
           (Asc(e.KeyChar) <> 8) And _
           (Asc(e.KeyChar) <> Asc(DecSep)) Then
            Beep()
            e.Handled = True
        ElseIf Asc(e.KeyChar) = Asc(DecSep) And Not (InStr(txb.Text, DecSep) = 0) Then
            Beep()
            e.Handled = True
        Else
            ' Only accepted keys mark the prices as changed.
            If Not InfoAlt Then
                InfoAlt = True
            End If
        End If

    End Sub

    Private Sub Tabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabs.SelectedIndexChanged

        'Match.Menu to Activate new intervenções or outros or Systemic 
        If (Not SavRegTest()) Then
            ' The intervention tab is recognised by its context menu, not by its index.
            If Tabs.TabPages(Tabs.SelectedIndex).ContextMenu Is cMenu_Interv Then
                SelectTab = "I"
                ToolBar1.Buttons(0).Visible = True
                ToolBar1.Buttons(1).Visible = False
                ToolBar1.Buttons(2).Visible = True
                ToolBar1.Buttons(3).Visible = False
            Else
                SelectTab = "O"
                ' The count check lets this branch run when no buttons have been added yet.
                If ToolBar1.Buttons.Count > 0 Then
                    ToolBar1.Buttons(0).Visible = False
                    ToolBar1.Buttons(1).Visible = False
                    ToolBar1.Buttons(2).Visible = False
                    ToolBar1.Buttons(3).Visible = False
                End If
            End If
        End If

    End Sub

    Private Sub txb_Interv_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Interv.KeyPress
        ' The length is checked before the key is added, so at 100 characters one more key is
        ' accepted, reaching 101, and the next is refused.
        If txb_Interv.Text.Trim.Length > 100 Then
            Beep()
            e.Handled = True
        Else
            ' Any accepted key marks the edit pending and switches to edit mode.
            IntervAlt = True
            Call AlterVisible(False)
        End If
    End Sub

    Private Sub lst_Intervencao_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lst_Intervencao.SelectedIndexChanged
        If lst_Intervencao.SelectedIndex = -1 Then Exit Sub
        ' The code is captured first because saving reloads the list and replaces its items.
        Dim Escolhido As Guid = CType(lst_Intervencao.SelectedItem, C_CombosGUID).Codigo
        If (Not SavRegTest()) Then 'Cancela todo o processo
            ' As on closing, SavInfo leaves a pending intervention edit, written here; saving
            ' reloads the list, so the item chosen is then selected again.
            If IntervAlt Then
                bt_Gravar_Click(Nothing, Nothing)
                For Each Item As C_CombosGUID In lst_Intervencao.Items
                    If Item.Codigo = Escolhido Then lst_Intervencao.SelectedItem = Item
                Next
                Exit Sub
            End If
            ' The Tag keeps the chosen item so bt_Gravar_Click can build its UPDATE from the
            ' item's code.
            txb_Interv.Visible = True
            txb_Interv.Tag = lst_Intervencao.SelectedItem
            txb_Interv.Text = CType(lst_Intervencao.Items(lst_Intervencao.SelectedIndex), C_CombosGUID).Descricao
            lbl_TotalReg.Text = CStr(lst_Intervencao.SelectedIndex + 1) & "/" & CStr(lst_Intervencao.Items.Count())
            Call AlterVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' Sets every caption from the resources in the current language; with AppIdioma as X the key
    ''' for the super label is X_Super.
    ''' </summary>
    Public Sub FormIdiomas()
        Me.Text = LoadResGeral.GetString(AppIdioma & "_Configuracoes")
        tab_Convers.Text = LoadResLocal.GetString(AppIdioma & "_Conversoes")
        lbl_Conversoes.Text = LoadResLocal.GetString(AppIdioma & "_Conversoes")
        lbl_Combustiveis.Text = LoadResLocal.GetString(AppIdioma & "_Combustiveis")
        lbl_Super.Text = LoadResLocal.GetString(AppIdioma & "_Super")
        lbl_95.Text = LoadResLocal.GetString(AppIdioma & "_95")
        lbl_98.Text = LoadResLocal.GetString(AppIdioma & "_98")
        lbl_Gasoleo.Text = LoadResLocal.GetString(AppIdioma & "_Gasoleo")
        lbl_GPL.Text = LoadResLocal.GetString(AppIdioma & "_GPL")
        lbl_Distancia.Text = LoadResLocal.GetString(AppIdioma & "_Distancia")
        rb_Km.Text = LoadResLocal.GetString(AppIdioma & "_Km")
        rb_Milhas.Text = LoadResLocal.GetString(AppIdioma & "_Miles")
        lbl_Quant.Text = LoadResLocal.GetString(AppIdioma & "_Quantidade")
        rb_Litros.Text = LoadResLocal.GetString(AppIdioma & "_Litros")
        rb_Galoes.Text = LoadResLocal.GetString(AppIdioma & "_Galoes")

        tab_Interv.Text = LoadResLocal.GetString(AppIdioma & "_Interv")
        lbl_TiposIntervencao.Text = LoadResLocal.GetString(AppIdioma & "_TiposInterv")
        ' The price label names the unit that CarregarCusto loads into the boxes.
        If App_Ltr Then
            lbl_PrecoL.Text = LoadResLocal.GetString(AppIdioma & "_CustoL")
        Else
            lbl_PrecoL.Text = LoadResLocal.GetString(AppIdioma & "_CustoG")
        End If

    End Sub

    ''' <summary>
    ''' Shows the soft input panel whenever one of the text boxes gains focus; LostFocus hides it.
    ''' </summary>
    Private Sub txb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Gasoleo.GotFocus, txb_98.GotFocus, txb_95.GotFocus, txb_GPL.GotFocus, txb_Interv.GotFocus, txb_Super.GotFocus
        Try
            InputPanel1.Enabled = True
        Catch
            ' Error number 5 is ignored silently; any other error shows its description.
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    Private Sub txb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Gasoleo.LostFocus, txb_98.LostFocus, txb_95.LostFocus, txb_GPL.LostFocus, txb_Interv.LostFocus, txb_Super.LostFocus
        Try
            InputPanel1.Enabled = False
        Catch
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The button's index picks the handler; the order comes from ConfigToolbar.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        Select Case ToolBar1.Buttons.IndexOf(e.Button)
            Case 0
                bt_Novo_Click(Nothing, Nothing)
                ' Same state as AlterVisible(False), set again after the handler.
                ToolBar1.Buttons(0).Visible = False
                ToolBar1.Buttons(1).Visible = True
                ToolBar1.Buttons(2).Visible = False
                ToolBar1.Buttons(3).Visible = True

            Case 1
                bt_Gravar_Click(Nothing, Nothing)
                ' Browse mode is forced after saving, even when blank text skipped the write.
                ToolBar1.Buttons(0).Visible = True
                ToolBar1.Buttons(1).Visible = False
                ToolBar1.Buttons(2).Visible = True
                ToolBar1.Buttons(3).Visible = False
            Case 2
                ' Delete leaves the toolbar as it was.
                bt_Apagar_Click(Nothing, Nothing)
            Case 3
                bt_Cancelar_Click(Nothing, Nothing)
                ToolBar1.Buttons(0).Visible = True
                ToolBar1.Buttons(1).Visible = False
                ToolBar1.Buttons(2).Visible = True
                ToolBar1.Buttons(3).Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' The order of Add fixes the indices 0 to 3 used throughout: new, save, delete, cancel.
    ''' </summary>
    Private Sub ConfigToolbar()
        ToolBar1.Buttons.Add(bt_New)
        ToolBar1.Buttons.Add(bt_Save)
        ToolBar1.Buttons.Add(bt_Delete)
        ToolBar1.Buttons.Add(bt_Cancel)

        ToolBar1.ImageList = ImageList1

        bt_New.ImageIndex = 0
        bt_Save.ImageIndex = 1
        ' Save and Cancel start hidden, so the form opens in browse mode.
        bt_Save.Visible = False
        bt_Delete.ImageIndex = 2
        bt_Cancel.ImageIndex = 3
        bt_Cancel.Visible = False

    End Sub

#End Region

End Class
