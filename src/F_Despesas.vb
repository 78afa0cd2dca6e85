' Lets the user browse, add, edit and soft-delete the expense records of one trip, keeping an
' in-memory table and a display grid both loaded from the Despesas table. Iniform must run after
' construction: it stores the trip code and date range, fills the type combo, loads Dt_Main and
' the grid, and shows the first record or starts a new one. Navigation, toolbar and closing paths
' first call SavRegTest, which can stop them while edits are pending. The InfoAlt, RegNovo and
' MostraReg flags track editing state between the control events and the save logic. RegNum
' indexes both tables, because they share one filter and order.
#Region " Imports "

Imports System.Data.SqlServerCe
Imports System.Data
Imports System.Math
Imports KilometerPPC.M_FuncoesGerais

#End Region

Public Class F_Despesas

    ''' <summary>
    ''' Builds the form, loads the local resource strings and the toolbar, then puts a date picker
    ''' in place of lbl_DataIni.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_DespesasRes", Me.GetType().Module.Assembly)
        ConfigToolbar()

        'Custom Intitialize (for datetimepicker change) ---------------------------------------
        dtp_Data = New RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker
        ' The picker takes the label's location, size and parent so it sits exactly where the
        ' designer placed the label; the label is then removed from the form.
        dtp_Data.Location = lbl_DataIni.Location
        dtp_Data.Size = lbl_DataIni.Size
        lbl_DataIni.Parent.Controls.Add(dtp_Data)
        lbl_DataIni.Parent.Controls.Remove(lbl_DataIni)
        dtp_Data.Format = RenvotiaCF_Objs.Renvotia_DTPicker.DateTimePickerFormat.Short
        '--------------------------------------------------------------------------------------
    End Sub

    Private WithEvents dtp_Data As RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker

#Region " Variáveis "

    'Idioma --------------------------------------------------------------
    Public LoadResLocal As Resources.ResourceManager

    '----------------------------------------------------------------------
    Private Const MainTable As String = "Despesas"

    'Nome do campo PK da tabela Principal
    Private MainTableKeys As String = "desp_Cod"
    ''' <summary>
    ''' Used both as SQL text in both queries and, after its keywords are stripped, as the DataView
    ''' sort that SavInfo uses to find a saved row again.
    ''' </summary>
    Private MainTableSort As String = "ORDER BY desp_Data DESC"

    'Estado de alteração
    Private InfoAlt As Boolean = False

    'Variaveis para determinar se registo novo
    Private RegNovo As Boolean = False

    'Regito seleccionado (Indice da tabela em memória)
    Private RegNum As Integer = 0

    'Tabela principal em memória e adaptador.
    Private Dt_Main As New DataTable
    Private Adp_Main As New SqlCeDataAdapter
    Private Bldr_Main As SqlCeCommandBuilder

    ''' <summary>
    ''' When True, closing is refused outright; every path in SavRegTest resets it to False.
    ''' </summary>
    Private Disparou As Boolean

    'DataGrid -------------------------------------------
    Private Dt_Grid As New DataTable
    Private Adp_Grid As New SqlCeDataAdapter

    'Variavel para indicar que é para mostrar o Registo
    Private MostraReg As Boolean

    'Variavel para indicar modo de visualização (True=Grelha False=Form)
    Private ModoGrid As Boolean

    'Datas da deslocação (Servem para penalizar no Insert e para verificar no Update)
    Private DataIni As Date
    ''' <summary>
    ''' Trip start and end; SavInfo rejects dates outside this range, and a new record starts on
    ''' DataIni.
    ''' </summary>
    Private DataFim As Date

    ''' <summary>
    ''' Text form of the trip's Guid, placed in every query so only this trip's expenses are loaded
    ''' or inserted.
    ''' </summary>
    Private DeslocCod As String

    Private handler As DataGridEvenOddHandler

#End Region

#Region " Eventos de Form "

    ''' <summary>
    ''' Closing is cancelled when SavRegTest reports that the user cancelled or that the save
    ''' failed, so the form stays open with its edits.
    ''' </summary>
    Private Sub F_Despesas_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If Disparou Then
            e.Cancel = True
            Exit Sub
        End If

        If SavRegTest() Then
            e.Cancel = True
            Me.Refresh()
            Me.Show()
        Else
            InfoAlt = False
            e.Cancel = False
        End If

    End Sub

#End Region

#Region " Botões Click "

    ''' <summary>
    ''' Each navigation handler follows the same order: resolve pending edits, refuse an empty
    ''' table, unselect the old grid row, move RegNum, then in grid mode move the grid row
    ''' (CurrentCellChanged then updates the counter) or in form mode redisplay the record.
    ''' </summary>
    Private Sub bt_MovFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        dGrid.UnSelect(RegNum)
        RegNum = 0
        If ModoGrid = True Then
            dGrid.CurrentRowIndex = RegNum
        Else
            MostraRegistos()
        End If

    End Sub

    Private Sub bt_MovLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        dGrid.UnSelect(RegNum)
        RegNum = Dt_Main.Rows.Count - 1
        If ModoGrid = True Then
            dGrid.CurrentRowIndex = RegNum
        Else
            MostraRegistos()
        End If

    End Sub

    Private Sub bt_MovNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        dGrid.UnSelect(RegNum)
        RegNum += 1
        ' Clamps at the last row; with 5 rows and RegNum 4, Next leaves it at 4.
        If RegNum >= Dt_Main.Rows.Count - 1 Then RegNum = Dt_Main.Rows.Count - 1
        If ModoGrid = True Then
            dGrid.CurrentRowIndex = RegNum
        Else
            MostraRegistos()
        End If

    End Sub

    Private Sub bt_MovPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        dGrid.UnSelect(RegNum)
        RegNum -= 1
        ' Clamps at the first row, so Prev on row 0 stays on row 0.
        If RegNum <= 0 Then RegNum = 0
        If ModoGrid = True Then
            dGrid.CurrentRowIndex = RegNum
        Else
            MostraRegistos()
        End If

    End Sub

#End Region

#Region " ToolBar Cod "

    ''' <summary>
    ''' Starts a new record: switches to form mode if needed, clears the fields and shows
    ''' Save/Cancel instead of New/Delete.
    ''' </summary>
    Private Sub bt_Novo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        ShowWaitCursor(True)

        If ModoGrid = True Then Call pic_Form_Click(Nothing, Nothing)

        LimpaForm()

        RegNovo = True
        InfoAlt = True

        pnl_Alteravel.Enabled = True
        lbl_TotalReg.Text = ""

        ' Defaults the date to the trip start so it passes the range check in SavInfo.
        dtp_Data.Value = DataIni

        cmb_Tipo.Focus()

        BotoesVisible(False)

        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Deletes the current record by setting its del flag rather than removing the row; both
    ''' loading queries filter del=0, so it drops out of Dt_Main and the grid after reload.
    ''' </summary>
    Private Sub bt_Apagar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If RegNovo = True Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_RegNovo"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' DefaultButton2 makes No the default answer for this confirmation.
        If MsgBox(LoadResGlobal.GetString(AppIdioma & "_Apagar"), MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Exit Sub

        Try
            ShowWaitCursor(True)

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()

            Dim Cmd As New SqlCeCommand("Update Despesas SET del=1, upd=0, ins=0 WHERE desp_Cod = '" & Dt_Main.Rows(RegNum).Item(MainTableKeys).ToString & "'", RenvotiaDBCE)
            Cmd.ExecuteNonQuery()

            RenvotiaDBCE.Close()

            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)

            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

            If Dt_Main.Rows.Count > 0 Then
                RenvotiaDBCE.Close()
                ' Steps back one row after the reload; deleting the third of five rows (RegNum 2)
                ' leaves four rows and shows the second (RegNum 1).
                bt_MovPrev_Click(Nothing, Nothing)
                lbl_TotalReg.Text = RegNum + 1 & "/" & Dt_Main.Rows.Count
            Else
                RenvotiaDBCE.Close()
                ' With no rows left the form goes straight into new-record mode.
                bt_Novo_Click(Nothing, Nothing)
            End If


            ShowWaitCursor(False)

        Catch ex As SqlCeException
            ShowWaitCursor(False)
            MsgBox(ex.Message & vbLf & vbLf & ex.Source, MsgBoxStyle.Critical)
        Catch
            ShowWaitCursor(False)
            MsgBox(Err.Description & vbLf & vbLf & Err.Source, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Discards edits by clearing the flags and reloading the current row from Dt_Main, or by
    ''' starting a fresh record when the table is empty.
    ''' </summary>
    Private Sub bt_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If ModoGrid = True Then Exit Sub 'Nao disponivel no ModoGrid

        'Cancelar quaisquer alteraçoes realizadas.
        InfoAlt = False
        RegNovo = False

        If Dt_Main.Rows.Count = 0 Then
            RenvotiaDBCE.Close()
            bt_Novo_Click(Nothing, Nothing)
        Else
            BotoesVisible(True)
            MostraRegistos()
        End If

        ShowWaitCursor(False)

    End Sub

    Private Sub bt_Gravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If ModoGrid = True Then Exit Sub 'Nao disponivel no ModoGrid

        SavInfo()

    End Sub

    ''' <summary>
    ''' Switches to form mode and shows the grid's current row; this works because grid row N and
    ''' Dt_Main row N are the same record.
    ''' </summary>
    Private Sub pic_Form_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_Form.Click

        ShowWaitCursor(True)
        ModoGrid = False
        pnl_Alteravel.Visible = True
        pnl_Grelha.Visible = False
        pic_Form.Visible = False
        pic_Grelha.Visible = True
        If Dt_Grid.Rows.Count = 0 Then
            bt_Novo_Click(Nothing, Nothing)
        Else
            RegNum = dGrid.CurrentRowIndex
            MostraRegistos()
        End If

        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Switches to grid mode after resolving pending edits; InPanel is disabled since no text box
    ''' is being edited.
    ''' </summary>
    Private Sub pic_Grelha_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_Grelha.Click
        If SavRegTest() Then Exit Sub

        ' Keeps the grid consistent with an empty main table.
        If Dt_Main.Rows.Count = 0 Then Dt_Grid.Clear()

        ShowWaitCursor(True)
        pnl_Alteravel.Visible = False
        pnl_Grelha.Visible = True
        pic_Form.Visible = True
        pic_Grelha.Visible = False
        InPanel.Enabled = False
        ModoGrid = True

        ShowWaitCursor(False)

    End Sub

#End Region

#Region " Funções "

    ''' <summary>
    ''' Copies row RegNum of Dt_Main into the controls. MostraReg is raised first so the change
    ''' events fired by these assignments do not mark the record as edited.
    ''' </summary>
    Private Sub MostraRegistos()
        ShowWaitCursor(True)

        MostraReg = True

        lbl_TotalReg.Text = RegNum + 1 & "/" & Dt_Main.Rows.Count

        'Data
        If Not IsDBNull(Dt_Main.Rows(RegNum).Item("desp_Data")) Then
            ' A null date leaves the picker showing its previous value.
            dtp_Data.Value = CType(Dt_Main.Rows(RegNum).Item("desp_Data").ToString, Date)
        End If

        'Combos Tipo
        FindComboItem(cmb_Tipo, CType(Dt_Main.Rows(RegNum).Item("desp_Tipo"), Integer), "", "")

        'Valor
        txb_Custo.Text = Round(CDbl(CNull(Dt_Main.Rows(RegNum).Item("desp_Valor"), 0)), 2)

        'Descrição
        txb_Descricao.Text = Dt_Main.Rows(RegNum).Item("desp_Descricao")

        MostraReg = False
        InfoAlt = False

        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Resets type, cost and description; the date picker keeps its value.
    ''' </summary>
    Private Sub LimpaForm()
        On Error Resume Next
        cmb_Tipo.SelectedIndex = -1
        txb_Descricao.Text = ""
        txb_Custo.Text = ""

        ' Clearing the combo fires CmbSelectedIndexChanged, which sets InfoAlt, so it is reset
        ' here afterwards.
        InfoAlt = False

    End Sub

    ''' <summary>
    ''' Returns True when nothing was saved (missing field, date outside the trip or an error) and
    ''' False after the command runs.
    ''' </summary>
    Private Function SavInfo() As Boolean
        ' Validar returns True when a required field is empty; it has already shown its message.
        If Validar() Then
            SavInfo = True
            Exit Function
        End If

        Try
            ' Both ends are inclusive: for a trip running from the 1st to the 3rd, a date on the
            ' 3rd is accepted and one on the 4th is rejected.
            If dtp_Data.Value.Date < DataIni Or dtp_Data.Value.Date > DataFim Then
                MsgBox(LoadResLocal.GetString(AppIdioma & "_DataMal"), MsgBoxStyle.Exclamation)
                SavInfo = True
                Exit Function
            End If

            ShowWaitCursor(True)
            Dim CmdGui As Guid  'Esta variável servirá para guardar o ID do registo (caso seja NEW)
            Dim Cmd As New SqlCeCommand
            Cmd.Connection = RenvotiaDBCE

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()

            'Obter NewID
            If RegNovo = True Then
                ' A new record takes its key from NewId() read through App_Config; ExecuteScalar
                ' returns the first row's value. An existing record reuses its stored key, which
                ' is needed again later to find the row.
                Cmd.CommandText = "SELECT NewId() as GUID FROM App_Config"
                CmdGui = CType(Cmd.ExecuteScalar, Guid)
            Else
                CmdGui = CType(Dt_Main.Rows(RegNum).Item(MainTableKeys), Guid)
            End If

            'Novo ------------------------------------------------------------------------------------------------------
            If RegNovo = True Then
                ' Numeric values are written as literals: the cost is converted to Single and
                ' DecSep is replaced with '.', so a cost typed as 12 DecSep 5 is written as 12.5.
                ' Dates use the MM-dd-yyyy form, and single quotes in the description become ´ so
                ' the text literal stays closed.
                Cmd.CommandText = _
                "INSERT INTO Despesas (desp_Cod, desp_Desloc, desp_Tipo, desp_Valor, desp_Data, desp_Descricao, ins, del) " & _
                "VALUES ('" & CmdGui.ToString & "', '" & DeslocCod & "'," & CType(cmb_Tipo.Items(cmb_Tipo.SelectedIndex), C_CombosNumerico).Codigo.ToString & ", " & _
                Replace(CSng(CEmpty(txb_Custo.Text, "0")), DecSep, ".") & ", " & _
                "'" & Format(dtp_Data.Value, "MM-dd-yyyy") & "', " & _
                "'" & Replace(txb_Descricao.Text, "'", "´") & "', " & _
                "1, 0)"
                'Update ----------------------------------------------------------------------------------------------------
            Else
                ' An update sets upd=1 and del=0 and leaves desp_Desloc and the key unchanged.
                Cmd.CommandText = _
                "UPDATE Despesas SET desp_Tipo= " & CType(cmb_Tipo.Items(cmb_Tipo.SelectedIndex), C_CombosNumerico).Codigo.ToString & ", " & _
                    "desp_Valor = " & Replace(CSng(CEmpty(txb_Custo.Text, "0")), DecSep, ".") & ", " & _
                    "desp_Data = '" & Format(dtp_Data.Value, "MM-dd-yyyy") & "', " & _
                    "desp_Descricao = '" & Replace(txb_Descricao.Text, "'", "´") & "', " & _
                    "del=0, " & _
                    "upd=1 " & _
                "WHERE desp_cod = '" & Dt_Main.Rows(RegNum).Item(MainTableKeys).ToString & "'"

            End If

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            Cmd.ExecuteNonQuery()
            SavInfo = False
            ' Both tables are reloaded, so RegNum may now point to a different row. The block
            ' below finds the saved record again.
            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)

            'Actualizar DataGrid
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

            Try
                'Filtrar a tabela em memória para calcular a posição do registo gravado na grelha.
                Dim sFind(1) As Object
                ' The key must match the view's sort columns in order: date first, then key.
                sFind(0) = Format(dtp_Data.Value, "MM-dd-yyyy")
                sFind(1) = CmdGui

                ' "ORDER BY desp_Data DESC" becomes "desp_Data , desp_Cod", an ascending sort on
                ' date then key, which makes the search value unique.
                Dt_Main.DefaultView.Sort = Replace(Replace(MainTableSort, "ORDER BY ", ""), "DESC", "") & ", " & MainTableKeys
                ' Find returns -1 when there is no match. In that case RegNum keeps its old
                ' value. A match is mapped back to the row's place in Dt_Main, which is sorted
                ' the other way.
                Dim iFind As Integer = Dt_Main.DefaultView.Find(sFind)
                If iFind <> -1 Then RegNum = Dt_Main.Rows.IndexOf(Dt_Main.DefaultView(iFind).Row)
            Catch ex As System.Exception
                'Se não for possível efectuar a ordenação mantém-se o registo actual.
            End Try

            ' Closed again here as well as in Finally, so the connection is shut before
            ' MostraRegistos runs.
            RenvotiaDBCE.Close()

            'Alterar as varíaveis de controlo.
            InfoAlt = False
            RegNovo = False
            BotoesVisible(True)

            ' Shows the saved record; the flags were reset first so the displayed values start
            ' unedited.
            MostraRegistos()

            ShowWaitCursor(False)

        Catch ex As SqlCeException
            ShowWaitCursor(False)
            MsgBox(ex.NativeError & " - " & ex.Message)
            SavInfo = True
            Exit Function
        Catch
            ShowWaitCursor(False)
            MsgBox(Err.Number & " - " & Err.Description)
            SavInfo = True
            Exit Function
        Finally
            ' Runs on every exit path, including the early returns for a bad date.
            RenvotiaDBCE.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns True when any required field is empty and shows one message listing all of them;
    ''' each check that fails moves focus to its control, so focus ends on the last one that failed.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim Msg As String = ""

        If dtp_Data.Value.ToString = "" Then
            Msg = Msg & LoadResGeral.GetString(AppIdioma & "_Data") & ", "
            Validar = True
        End If

        If cmb_Tipo.SelectedIndex = -1 Then
            Msg = Msg & LoadResGeral.GetString(AppIdioma & "_Tipo") & ", "
            Validar = True
            cmb_Tipo.Focus()
        End If

        If txb_Custo.Text.Trim = "" Then
            Msg = Msg & LoadResGeral.GetString(AppIdioma & "_Valor") & ", "
            Validar = True
            txb_Custo.Focus()
        End If

        ' Drops the trailing ", "; with type and cost both missing, the list reads as the two
        ' localized names joined by ", ".
        If Len(Msg) > 0 Then Msg = Mid(Msg, 1, Len(Msg) - 2)

        If Validar Then
            Beep()
            Beep()
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_Obrig") & vbCrLf & Msg, MsgBoxStyle.Information)
        End If

    End Function

    ''' <summary>
    ''' Asks about pending edits and returns True when the caller must stop. Yes saves and returns
    ''' SavInfo's result, so a failed save also blocks. No discards the edits and redisplays the
    ''' record or empties the form. Cancel keeps the edits.
    ''' </summary>
    Private Function SavRegTest() As Boolean

        Try
            If InfoAlt = True Or RegNovo = True Then
                Dim Resp As Integer = MsgBox(LoadResGlobal.GetString(AppIdioma & "_SavRegTest"), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question)
                If Resp = MsgBoxResult.Yes Then
                    SavRegTest = SavInfo()
                    Disparou = False
                ElseIf Resp = MsgBoxResult.No Then
                    InfoAlt = False
                    SavRegTest = False
                    RegNovo = False
                    Disparou = False
                    If Dt_Main.Rows.Count > 0 Then
                        MostraRegistos()
                    Else
                        LimpaForm()
                        ' With no records left, the form is locked until New is pressed.
                        pnl_Alteravel.Enabled = False
                    End If
                    BotoesVisible(True)
                Else
                    InfoAlt = True
                    SavRegTest = True
                    Disparou = False
                End If
            End If

        Catch
            MsgBox(Err.Number & " - " & ErrorToString(), MsgBoxStyle.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Entry point after construction: it stores the trip context, builds the combo and grid, and
    ''' loads the data. It returns False when loading raises an error, which it has already shown.
    ''' </summary>
    Public Function Iniform(ByVal CodDesloc As Guid, ByVal dDataIni As Date, ByVal dDataFim As Date, ByVal Descricao As String) As Boolean

        Try
            ShowWaitCursor(True)

            DataIni = dDataIni
            DataFim = dDataFim

            ' Localized title built from the resource text, the start date and the trip
            ' description.
            lbl_Deslocacao.Text = SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_Titulo"), DataIni, Descricao)
            DeslocCod = CodDesloc.ToString

            BotoesVisible(True)

            FormIdiomas()

            'Adiconar itens ao combo
            Dim Itm1 As New C_CombosNumerico
            ' Codes 0 to 3 match the desp_Tipo values that the grid's CASE expression turns into
            ' the same four resource labels.
            Itm1.Codigo = 0
            Itm1.Descricao = LoadResGeral.GetString(AppIdioma & "_despesa0")
            Dim Itm2 As New C_CombosNumerico
            Itm2.Codigo = 1
            Itm2.Descricao = LoadResGeral.GetString(AppIdioma & "_despesa1")
            Dim Itm3 As New C_CombosNumerico
            Itm3.Codigo = 2
            Itm3.Descricao = LoadResGeral.GetString(AppIdioma & "_despesa2")
            Dim Itm4 As New C_CombosNumerico
            Itm4.Codigo = 3
            Itm4.Descricao = LoadResGeral.GetString(AppIdioma & "_despesa3")
            cmb_Tipo.Items.Add(Itm1)
            cmb_Tipo.Items.Add(Itm2)
            cmb_Tipo.Items.Add(Itm3)
            cmb_Tipo.Items.Add(Itm4)

            'Grid
            dGrid.DataSource = Dt_Grid
            dGrid.HeaderForeColor = Color.Black

            ' Kept in a field so the row-colouring handler stays alive as long as the form.
            handler = New DataGridEvenOddHandler(dGrid)
            handler.EvenRowColor = Color.RoyalBlue
            handler.OddRowColor = Color.White
            handler.EvenRowTextColor = Color.White

            'Carregar a Tabela em memória
            Dt_Main.Clear()
            Adp_Main.SelectCommand = New SqlCeCommand("SELECT * FROM Despesas WHERE del=0 AND desp_Desloc ='" & DeslocCod & "' " & MainTableSort, RenvotiaDBCE)
            ' The command builder is attached to the adapter, while the saves themselves run
            ' through direct SQL commands.
            Bldr_Main = New SqlCeCommandBuilder(Adp_Main)
            Adp_Main.Fill(Dt_Main)

            ' Declaring desp_Cod as primary key lets the rows be identified by their key.
            Dt_Main.PrimaryKey = New DataColumn() {Dt_Main.Columns(MainTableKeys)}

            'Carregar o DataGrid --------------------------------------------------------------
            CarregarGrid()
            '----------------------------------------------------------------------------------

            pnl_Alteravel.Enabled = True

            RenvotiaDBCE.Close()

            'Verificar se a tabela está vazia
            If Dt_Main.Rows.Count = 0 Then
                ' An empty trip opens straight into new-record mode.
                bt_Novo_Click(Nothing, Nothing)
            Else
                RegNum = 0
                MostraRegistos()
                BotoesVisible(True)
            End If
            Return True

        Catch ex As SqlCeException
            ShowWaitCursor(False)
            MsgBox(ex.NativeError & " - " & ex.Message & vbLf & vbLf & ex.Source, MsgBoxStyle.Critical)
            Return False
        Catch ex As Exception
            ShowWaitCursor(False)
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        Finally
            ShowWaitCursor(False)
        End Try

    End Function

    ''' <summary>
    ''' True is browsing mode (New and Delete shown); False is editing mode (Save and Cancel shown).
    ''' </summary>
    Private Sub BotoesVisible(ByRef ActivarNovo As Boolean)

        bt_Delete.Visible = ActivarNovo
        bt_Cancel.Visible = Not ActivarNovo
        bt_Save.Visible = Not ActivarNovo
        bt_New.Visible = ActivarNovo

    End Sub

    ''' <summary>
    ''' Loads the display table with localized column names used as aliases. It shares Dt_Main's
    ''' WHERE and ORDER BY so that row indexes line up between the two.
    ''' </summary>
    Private Sub CarregarGrid()

        Try
            ' Style 3 of CONVERT yields dd/mm/yy. The nested CASE maps types 0, 1 and 2 to their
            ' labels, and any other value gets the type-3 label.
            Adp_Grid = New SqlCeDataAdapter("SELECT CONVERT(nvarchar(12), desp_Data, 3) AS " & _
                        LoadResGeral.GetString(AppIdioma & "_Data") & ", " & _
                        "(CASE WHEN (desp_Tipo = 0) THEN '" & LoadResGeral.GetString(AppIdioma & "_despesa0") & "' " & _
                            "ELSE (CASE WHEN (desp_Tipo = 1) THEN '" & LoadResGeral.GetString(AppIdioma & "_despesa1") & "' " & _
                            "ELSE (CASE WHEN (desp_Tipo = 2) THEN '" & LoadResGeral.GetString(AppIdioma & "_despesa2") & "' " & _
                                "ELSE '" & LoadResGeral.GetString(AppIdioma & "_despesa3") & "' " & _
                            "END) " & _
                            "END) " & _
                        "END) AS " & LoadResGeral.GetString(AppIdioma & "_Tipo") & ", " & _
                        "desp_Descricao AS " & LoadResGeral.GetString(AppIdioma & "_Descricao") & ", " & _
                        "ROUND(desp_Valor,2) AS " & LoadResGeral.GetString(AppIdioma & "_Valor") & " " & _
                        "FROM Despesas WHERE Del = 0 AND desp_Desloc ='" & DeslocCod & "' " & MainTableSort, RenvotiaDBCE)
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)

        Catch ex As SqlCeException
            MsgBox(ex.NativeError & " - " & ex.Message & vbLf & vbLf & ex.Source, MsgBoxStyle.Critical)
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        Finally
            RenvotiaDBCE.Close()
        End Try

    End Sub

#End Region

#Region " Eventos dos Controlos "

    ''' <summary>
    ''' A user change of type marks the record as edited, but not while MostraRegistos is filling
    ''' the form.
    ''' </summary>
    Private Sub CmbSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmb_Tipo.SelectedIndexChanged
        If MostraReg = False Then
            If Not InfoAlt Then
                InfoAlt = True
                BotoesVisible(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same rule as the combo. Focus then moves to the label so the picker closes after each
    ''' change.
    ''' </summary>
    Private Sub dtp_Data_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtp_Data.ValueChanged
        If InfoAlt = False And MostraReg = False Then
            InfoAlt = True
            BotoesVisible(False)
        End If

        lbl_Data.Focus()
    End Sub

    ''' <summary>
    ''' Any key in the description marks the record as edited, even one that changes nothing.
    ''' </summary>
    Private Sub txb_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Descricao.KeyPress
        InfoAlt = True
        BotoesVisible(False)

    End Sub

    ''' <summary>
    ''' Cost input accepts only digits 0 to 9, backspace (8) and one DecSep; a second separator or a
    ''' 13th character is rejected with a beep. Backspace is always allowed so the field can be
    ''' shortened.
    ''' </summary>
    Private Sub txb_Dec_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Custo.KeyPress

        Dim Txt As TextBox = sender

        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And _
            Asc(e.KeyChar) <> 8 And _
            Asc(e.KeyChar) <> Asc(DecSep) Then
            Microsoft.VisualBasic.Beep()
            e.Handled = True
            Exit Sub
        Else
            If Asc(e.KeyChar) = Asc(DecSep) Then
                If Not InStr(Txt.Text, DecSep) = 0 Then
                    Microsoft.VisualBasic.Beep()
                    e.Handled = True
                    Exit Sub
                End If
            End If
        End If

        If Txt.Text.Length >= 12 And Asc(e.KeyChar) <> 8 Then
            Microsoft.VisualBasic.Beep()
            e.Handled = True
            Exit Sub
        End If

        If Not InfoAlt Then
            InfoAlt = True
            BotoesVisible(False)
        End If
    End Sub

    ''' <summary>
    ''' Applies the localized captions for the current AppIdioma.
    ''' </summary>
    Sub FormIdiomas()

        Me.Text = LoadResGeral.GetString(AppIdioma & "_Despesas")
        lbl_Data.Text = LoadResGeral.GetString(AppIdioma & "_Data") & ":"
        lbl_Tipo.Text = LoadResGeral.GetString(AppIdioma & "_Tipo") & ":"
        lbl_Custo.Text = LoadResGeral.GetString(AppIdioma & "_Valor") & ":"
        lbl_Descricao.Text = LoadResGeral.GetString(AppIdioma & "_Descricao") & ":"

    End Sub

    Private Sub mnu_Mostrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Mostrar.Click
        pic_Form_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The cases follow the order in which ConfigToolbar adds the buttons. Indices 4 and 5 are the
    ''' blank and separator buttons, and 10 to 13 are not handled.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick

        Select Case ToolBar1.Buttons.IndexOf(e.Button)
            'First
            Case 0
                bt_MovFirst_Click(Nothing, Nothing)
                'Prev
            Case 1
                bt_MovPrev_Click(Nothing, Nothing)
                'Next
            Case 2
                bt_MovNext_Click(Nothing, Nothing)
                'Last
            Case 3
                bt_MovLast_Click(Nothing, Nothing)
                'Blank
            Case 4
                'Blank
            Case 5
                'New
            Case 6
                bt_Novo_Click(Nothing, Nothing)
                'Save
            Case 7
                bt_Gravar_Click(Nothing, Nothing)
                'Delete
            Case 8
                bt_Apagar_Click(Nothing, Nothing)
                'Cancel
            Case 9
                bt_Cancelar_Click(Nothing, Nothing)
        End Select

    End Sub

    ''' <summary>
    ''' InPanel is enabled only while a text box has focus. Error 5 is ignored silently and any
    ''' other error is shown.
    ''' </summary>
    Private Sub txb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Custo.GotFocus, txb_Descricao.GotFocus
        Try
            InPanel.Enabled = True
        Catch
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    Private Sub txb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Custo.LostFocus, txb_Descricao.LostFocus
        Try
            InPanel.Enabled = False
        Catch
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Highlights the whole current row and updates the counter. RegNum follows the grid only in
    ''' grid mode, so it is not moved while the form is showing.
    ''' </summary>
    Private Sub dGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dGrid.CurrentCellChanged
        dGrid.Select(dGrid.CurrentCell.RowNumber)
        If ModoGrid Then RegNum = dGrid.CurrentCell.RowNumber
        lbl_TotalReg.Text = dGrid.CurrentCell.RowNumber + 1 & "/" & Dt_Main.Rows.Count
    End Sub

    ''' <summary>
    ''' The order of the Add calls defines the button indices used in ToolBar1_ButtonClick, and the
    ''' ImageIndex values point into ImageList1. Save and Cancel start hidden because the form opens
    ''' in browsing mode.
    ''' </summary>
    Private Sub ConfigToolbar()
        ToolBar1.Buttons.Add(bt_First)
        ToolBar1.Buttons.Add(bt_Prev)
        ToolBar1.Buttons.Add(bt_Next)
        ToolBar1.Buttons.Add(bt_Last)
        ToolBar1.Buttons.Add(bt_Empty1)
        ToolBar1.Buttons.Add(bt_Sep1)
        ToolBar1.Buttons.Add(bt_New)
        ToolBar1.Buttons.Add(bt_Save)
        ToolBar1.Buttons.Add(bt_Delete)
        ToolBar1.Buttons.Add(bt_Cancel)
        ToolBar1.Buttons.Add(bt_Empty2)
        ToolBar1.Buttons.Add(bt_Sep2)
        ToolBar1.Buttons.Add(bt_Up)
        ToolBar1.Buttons.Add(bt_Down)
        ToolBar1.ImageList = ImageList1

        bt_First.ImageIndex = 0
        bt_Prev.ImageIndex = 1
        bt_Next.ImageIndex = 2
        bt_Last.ImageIndex = 3
        bt_Empty1.Enabled = False
        bt_Sep1.Style = ToolBarButtonStyle.Separator
        bt_New.ImageIndex = 4
        bt_Save.ImageIndex = 5
        bt_Save.Visible = False
        bt_Delete.ImageIndex = 6
        bt_Cancel.ImageIndex = 7
        bt_Cancel.Visible = False
        bt_Empty2.Enabled = False
        bt_Sep2.Style = ToolBarButtonStyle.Separator
        bt_Sep2.Visible = False
        bt_Up.ImageIndex = 8
        bt_Up.Visible = False
        bt_Down.ImageIndex = 9
        bt_Down.Visible = False
    End Sub

#End Region

End Class
