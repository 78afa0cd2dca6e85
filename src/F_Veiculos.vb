#Region " Imports "

Imports System.Data.SqlServerCe
Imports KilometerPPC.M_FuncoesGerais

#End Region

''' <summary>
''' The vehicles, one at a time: the Veiculos rows not deleted, ordered by make, model and plate.
''' The menu only creates the form and shows it, so Form_Load runs Iniform. The other screens list
''' these rows by plate (CarregarComboGUID) and read make, model, fuel and both odometer columns.
''' </summary>
Public Class F_Veiculos

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_VeiculosRes", Me.GetType().Module.Assembly)
        ConfigToolbar()
    End Sub

#Region " Variáveis "

    'Idioma --------------------------------------------------------------
    Public LoadResLocal As Resources.ResourceManager

    '----------------------------------------------------------------------
    Private Const MainTable As String = "Veiculos"

    'Nome do campo PK da tabela Principal
    Private MainTableKeys As String = "ve_Cod"
    Private MainTableSort As String = "ORDER BY ve_Marca, ve_Modelo, ve_Matricula"

    'Estado de alteração
    Private InfoAlt As Boolean = False

    'Variaveis para determinar se registo novo
    Private RegNovo As Boolean = False

    'Regito seleccionado (Indice da tabela em memória)
    Private RegNum As Integer = 0

    'Tabela principal em memória e adaptador.
    Private Dt_Main As New DataTable
    Private Adp_Main As New SqlCeDataAdapter

    ''' <summary>
    ''' True only while MostraRegistos fills the controls, so the combo handler does not take it
    ''' for a user edit.
    ''' </summary>
    Private MostraReg As Boolean

#End Region

#Region " Eventos de Form "

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Iniform()
    End Sub

    ''' <summary>
    ''' Closing is refused while SavRegTest reports that the user kept a pending edit.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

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

    Private Sub bt_MovFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        RegNum = 0
        MostraRegistos()

    End Sub

    Private Sub bt_MovLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        RegNum = Dt_Main.Rows.Count - 1
        MostraRegistos()

    End Sub

    Private Sub bt_MovNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Clamped at the last row. Next on the last vehicle stays there.
        RegNum += 1
        If RegNum >= Dt_Main.Rows.Count - 1 Then RegNum = Dt_Main.Rows.Count - 1
        MostraRegistos()

    End Sub

    Private Sub bt_MovPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Clamped at 0. Prev on the first vehicle stays there.
        RegNum -= 1
        If RegNum <= 0 Then RegNum = 0
        MostraRegistos()

    End Sub

    Private Sub pic_Up_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Shows the lower fields: the bottom of pnl_Principal meets the bottom of pnl_Alteravel.
        pnl_Principal.Top = pnl_Alteravel.Height - pnl_Principal.Height
        bt_Down.Visible = True
        bt_Up.Visible = False
    End Sub

    Private Sub pic_Down_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pnl_Principal.Top = 0
        bt_Down.Visible = False
        bt_Up.Visible = True
    End Sub

#End Region

#Region " ToolBar Cod "

    Private Sub bt_Novo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SavRegTest() Then Exit Sub

        ShowWaitCursor(True)

        LimpaForm()

        RegNovo = True
        InfoAlt = True

        pnl_Alteravel.Enabled = True

        txb_Matricula.Focus()

        BotoesVisible(False)

        ShowWaitCursor(False)

    End Sub

    Private Sub bt_Apagar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If RegNovo = True Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_RegNovo"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If Dt_Main.Rows.Count = 0 Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_SemRegistos"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If MsgBox(LoadResGlobal.GetString(AppIdioma & "_Apagar"), MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then Exit Sub

        Try
            ShowWaitCursor(True)

            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()

            ' Soft delete, as the other screens do: the row stays with del=1 and its ins and upd
            ' flags cleared. Every list of vehicles filters on del=0.
            Dim Cmd As New SqlCeCommand("UPDATE Veiculos SET del=1, upd=0, ins=0 WHERE ve_Cod = ?", RenvotiaDBCE)
            Cmd.Parameters.Add(New SqlCeParameter("ve_Cod", Dt_Main.Rows(RegNum).Item(MainTableKeys)))
            Cmd.ExecuteNonQuery()

            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)

            RenvotiaDBCE.Close()
            ShowWaitCursor(False)

            If Dt_Main.Rows.Count > 0 Then
                ' The vehicle before the deleted one is shown, or the new first one.
                If RegNum > 0 Then RegNum -= 1
                MostraRegistos()
            Else
                SemVeiculos()
            End If

        Catch ex As SqlCeException
            ShowWaitCursor(False)
            MsgBox(ex.Message & vbLf & vbLf & ex.Source, MsgBoxStyle.Critical)
        Catch
            ShowWaitCursor(False)
            MsgBox(Err.Description & vbLf & vbLf & Err.Source, MsgBoxStyle.Critical)
        Finally
            RenvotiaDBCE.Close()
        End Try

    End Sub

    Private Sub bt_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'Cancelar quaisquer alteraçoes realizadas.
        InfoAlt = False
        RegNovo = False

        ' With no vehicle to show again, the form is emptied and locked; New stays on the toolbar.
        If Dt_Main.Rows.Count = 0 Then
            LimpaForm()
            pnl_Alteravel.Enabled = False
        Else
            MostraRegistos()
        End If
        BotoesVisible(True)

        ShowWaitCursor(False)

    End Sub

    Private Sub bt_Gravar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        SavInfo()

    End Sub

#End Region

#Region " Funções "

    Private Sub MostraRegistos()
        ShowWaitCursor(True)

        MostraReg = True

        Dim Linha As DataRow = Dt_Main.Rows(RegNum)

        lbl_TotalReg.Text = RegNum + 1 & "/" & Dt_Main.Rows.Count
        lbl_Veiculo.Text = Linha.Item("ve_Marca") & " " & Linha.Item("ve_Modelo")

        txb_Matricula.Text = Linha.Item("ve_Matricula").ToString
        txb_Marca.Text = Linha.Item("ve_Marca").ToString
        txb_Modelo.Text = Linha.Item("ve_Modelo").ToString
        FindComboItemGUID(cmb_Combustivel, CType(Linha.Item("ve_Combust"), Guid))

        txb_Mes.Text = CNull(Linha.Item("ve_Mes"), "")
        txb_Ano.Text = CNull(Linha.Item("ve_Ano"), "")
        txb_MesAq.Text = CNull(Linha.Item("ve_MesAq"), "")
        txb_AnoAq.Text = CNull(Linha.Item("ve_AnoAq"), "")
        txb_Custo.Text = Math.Round(CDbl(CNull(Linha.Item("ve_CustoIni"), 0)), 2)

        ' Distances are shown in the unit in use: the km columns with App_Km, else the miles ones.
        If App_Km Then
            txb_KmIni.Text = CNull(Linha.Item("ve_KmIni"), "")
            txb_Km.Text = CNull(Linha.Item("ve_Km"), "")
            txb_RevKm.Text = CNull(Linha.Item("ve_RevKm"), "")
            txb_OleoKm.Text = CNull(Linha.Item("ve_OleoKm"), "")
        Else
            txb_KmIni.Text = CNull(Linha.Item("ve_MiIni"), "")
            txb_Km.Text = CNull(Linha.Item("ve_Miles"), "")
            txb_RevKm.Text = CNull(Linha.Item("ve_RevMi"), "")
            txb_OleoKm.Text = CNull(Linha.Item("ve_OleoMi"), "")
        End If

        pnl_Alteravel.Enabled = True

        MostraReg = False
        InfoAlt = False

        BotoesVisible(True)

        ShowWaitCursor(False)

    End Sub

    Private Sub LimpaForm()
        On Error Resume Next
        lbl_Veiculo.Text = ""
        lbl_TotalReg.Text = ""
        txb_Matricula.Text = ""
        txb_Marca.Text = ""
        txb_Modelo.Text = ""
        cmb_Combustivel.SelectedIndex = -1
        txb_Mes.Text = ""
        txb_Ano.Text = ""
        txb_MesAq.Text = ""
        txb_AnoAq.Text = ""
        txb_Custo.Text = ""
        txb_KmIni.Text = ""
        txb_Km.Text = ""
        txb_RevKm.Text = ""
        txb_OleoKm.Text = ""

        InfoAlt = False

    End Sub

    ''' <summary>
    ''' The table is empty (on opening, or after the last vehicle was deleted): Yes starts a new
    ''' vehicle, No leaves the form empty and locked with New on the toolbar.
    ''' </summary>
    Private Sub SemVeiculos()
        If MsgBox(LoadResLocal.GetString(AppIdioma & "_SemVeiculos"), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            bt_Novo_Click(Nothing, Nothing)
        Else
            LimpaForm()
            pnl_Alteravel.Enabled = False
            BotoesVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' The distance typed in Txb (in the unit in use, App_Km) as km when EmKm, else as miles:
    ''' Conversoes(1, km) gives miles and Conversoes(2, miles) gives km. DBNull when Txb is empty.
    ''' </summary>
    Private Function Distancia(ByVal Txb As TextBox, ByVal EmKm As Boolean) As Object
        If Txb.Text.Trim = "" Then Return DBNull.Value
        If App_Km = EmKm Then Return CInt(Txb.Text)
        If EmKm Then Return CInt(Conversoes(2, CSng(Txb.Text)))
        Return CInt(Conversoes(1, CSng(Txb.Text)))
    End Function

    ''' <summary>
    ''' The whole number in Txb, or DBNull when it is empty (month and year columns).
    ''' </summary>
    Private Function Numero(ByVal Txb As TextBox) As Object
        If Txb.Text.Trim = "" Then Return DBNull.Value
        Return CInt(Txb.Text)
    End Function

    ''' <summary>
    ''' True, after its message, when a month/year pair is no date up to this month: the year must
    ''' be from 1900, the month (which needs a year) 1 to 12, and ValidarData must accept them. An
    ''' empty pair, or a year alone, is accepted.
    ''' </summary>
    Private Function DataInvalida(ByVal txb_M As TextBox, ByVal txb_A As TextBox, ByVal Nome As String) As Boolean
        Dim Mes As String = txb_M.Text.Trim, Ano As String = txb_A.Text.Trim

        If Mes = "" And Ano = "" Then Return False

        If Ano = "" OrElse CInt(Ano) < 1900 OrElse (Mes <> "" AndAlso (CInt(Mes) < 1 Or CInt(Mes) > 12)) OrElse ValidarData(Ano, Mes, "1") Then
            MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_DataInv"), Nome), MsgBoxStyle.Exclamation)
            txb_M.Focus()
            Return True
        End If

        If DateSerial(CInt(Ano), CInt(CEmpty(Mes, "1")), 1) > Today Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_DataSup"), MsgBoxStyle.Exclamation)
            txb_M.Focus()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True when nothing was saved (a required field missing, a wrong date or a database
    ''' error) and False after the write.
    ''' </summary>
    Private Function SavInfo() As Boolean
        If Validar() Then
            SavInfo = True
            Exit Function
        End If

        Try
            If DataInvalida(txb_Mes, txb_Ano, LoadResLocal.GetString(AppIdioma & "_DataMatricula")) OrElse _
               DataInvalida(txb_MesAq, txb_AnoAq, LoadResLocal.GetString(AppIdioma & "_DataAquisicao")) Then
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
                Cmd.CommandText = "SELECT NewId() as GUID FROM App_Config"
                CmdGui = CType(Cmd.ExecuteScalar, Guid)
            Else
                CmdGui = CType(Dt_Main.Rows(RegNum).Item(MainTableKeys), Guid)
            End If

            ' Every distance is stored in both units.
            Dim KmIni As Integer = Distancia(txb_KmIni, True)
            Dim MiIni As Integer = Distancia(txb_KmIni, False)
            Dim Km As Integer = KmIni, Miles As Integer = MiIni

            ' The current reading starts at the initial one. Later, refuellings and trips raise it;
            ' an edit of the initial reading moves it too while nothing has raised it yet, and
            ' never leaves it below the initial reading.
            If RegNovo = False Then
                Dim Linha As DataRow = Dt_Main.Rows(RegNum)
                Dim KmActual As Integer = CInt(CNull(Linha.Item("ve_Km"), "0"))
                If KmActual <> CInt(CNull(Linha.Item("ve_KmIni"), "0")) And KmActual >= KmIni Then
                    Km = KmActual
                    Miles = CInt(CNull(Linha.Item("ve_Miles"), "0"))
                End If
            End If

            'Novo ------------------------------------------------------------------------------------------------------
            If RegNovo = True Then
                ' New rows are flagged ins=1, del=0.
                Cmd.CommandText = _
                "INSERT INTO Veiculos (ve_Cod, ve_Matricula, ve_Marca, ve_Modelo, ve_Combust, ve_Mes, ve_Ano, ve_MesAq, ve_AnoAq, " & _
                "ve_CustoIni, ve_KmIni, ve_MiIni, ve_Km, ve_Miles, ve_RevKm, ve_RevMi, ve_OleoKm, ve_OleoMi, ins, del) " & _
                "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 1, 0)"
                Cmd.Parameters.Add(New SqlCeParameter("ve_Cod", CmdGui))
                'Update ----------------------------------------------------------------------------------------------------
            Else
                ' Edits set upd=1 on the row with the current key.
                Cmd.CommandText = _
                "UPDATE Veiculos SET ve_Matricula = ?, ve_Marca = ?, ve_Modelo = ?, ve_Combust = ?, ve_Mes = ?, ve_Ano = ?, " & _
                "ve_MesAq = ?, ve_AnoAq = ?, ve_CustoIni = ?, ve_KmIni = ?, ve_MiIni = ?, ve_Km = ?, ve_Miles = ?, " & _
                "ve_RevKm = ?, ve_RevMi = ?, ve_OleoKm = ?, ve_OleoMi = ?, del = 0, upd = 1 WHERE ve_Cod = ?"
            End If

            ' The values, in the order of the ? marks above.
            Cmd.Parameters.Add(New SqlCeParameter("ve_Matricula", txb_Matricula.Text.Trim))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Marca", txb_Marca.Text.Trim))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Modelo", txb_Modelo.Text.Trim))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Combust", CType(cmb_Combustivel.Items(cmb_Combustivel.SelectedIndex), C_CombosGUID).Codigo))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Mes", Numero(txb_Mes)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Ano", Numero(txb_Ano)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_MesAq", Numero(txb_MesAq)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_AnoAq", Numero(txb_AnoAq)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_CustoIni", CSng(CEmpty(txb_Custo.Text, "0"))))
            Cmd.Parameters.Add(New SqlCeParameter("ve_KmIni", KmIni))
            Cmd.Parameters.Add(New SqlCeParameter("ve_MiIni", MiIni))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Km", Km))
            Cmd.Parameters.Add(New SqlCeParameter("ve_Miles", Miles))
            Cmd.Parameters.Add(New SqlCeParameter("ve_RevKm", Distancia(txb_RevKm, True)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_RevMi", Distancia(txb_RevKm, False)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_OleoKm", Distancia(txb_OleoKm, True)))
            Cmd.Parameters.Add(New SqlCeParameter("ve_OleoMi", Distancia(txb_OleoKm, False)))
            If RegNovo = False Then Cmd.Parameters.Add(New SqlCeParameter("ve_Cod", CmdGui))

            Cmd.ExecuteNonQuery()
            SavInfo = False

            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)

            ' The saved vehicle is found again by its key: the order by make and model may have
            ' moved it.
            RegNum = Dt_Main.Rows.IndexOf(Dt_Main.Rows.Find(CmdGui))

            RenvotiaDBCE.Close()

            'Alterar as varíaveis de controlo.
            InfoAlt = False
            RegNovo = False
            BotoesVisible(True)

            MostraRegistos()

            ShowWaitCursor(False)

        Catch ex As SqlCeException
            ShowWaitCursor(False)
            MsgBox(ex.NativeError & " - " & ex.Message)
            SavInfo = True
        Catch
            ShowWaitCursor(False)
            MsgBox(Err.Number & " - " & Err.Description)
            SavInfo = True
        Finally
            RenvotiaDBCE.Close()
        End Try

    End Function

    ''' <summary>
    ''' True (after the message listing them) when a required field is empty: plate, make, model,
    ''' fuel and initial odometer. Focus goes to the first one missing.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim Msg As String = ""

        If txb_Matricula.Text.Trim = "" Then
            Msg = Msg & LoadResLocal.GetString(AppIdioma & "_Matricula") & ", "
            If Not Validar Then txb_Matricula.Focus()
            Validar = True
        End If

        If txb_Marca.Text.Trim = "" Then
            Msg = Msg & LoadResLocal.GetString(AppIdioma & "_Marca") & ", "
            If Not Validar Then txb_Marca.Focus()
            Validar = True
        End If

        If txb_Modelo.Text.Trim = "" Then
            Msg = Msg & LoadResLocal.GetString(AppIdioma & "_Modelo") & ", "
            If Not Validar Then txb_Modelo.Focus()
            Validar = True
        End If

        If cmb_Combustivel.SelectedIndex = -1 Then
            Msg = Msg & LoadResGlobal.GetString(AppIdioma & "_Combustivel") & ", "
            If Not Validar Then cmb_Combustivel.Focus()
            Validar = True
        End If

        If txb_KmIni.Text.Trim = "" Then
            Msg = Msg & LoadResLocal.GetString(AppIdioma & "_OdomIni") & ", "
            If Not Validar Then txb_KmIni.Focus()
            Validar = True
        End If

        ' Removes the trailing ", ". For example, "Plate, Model, " becomes "Plate, Model".
        If Len(Msg) > 0 Then Msg = Mid(Msg, 1, Len(Msg) - 2)

        If Validar Then
            Beep()
            Beep()
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_Obrig") & vbCrLf & Msg, MsgBoxStyle.Information)
        End If

    End Function

    ''' <summary>
    ''' Returns True when the caller must stop: the user chose Cancel, or chose Yes and the save did
    ''' not happen. It returns False when nothing is pending, when the user chose No, or when the
    ''' save succeeded.
    ''' </summary>
    Private Function SavRegTest() As Boolean

        Try
            If InfoAlt = True Or RegNovo = True Then
                Dim Resp As Integer = MsgBox(LoadResGlobal.GetString(AppIdioma & "_SavRegTest"), MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question)
                If Resp = MsgBoxResult.Yes Then
                    SavRegTest = SavInfo()
                ElseIf Resp = MsgBoxResult.No Then
                    InfoAlt = False
                    SavRegTest = False
                    RegNovo = False
                    ' Choosing No throws the edit away. The current row is shown again, or the
                    ' form is cleared and locked if the table is empty.
                    If Dt_Main.Rows.Count > 0 Then
                        MostraRegistos()
                    Else
                        LimpaForm()
                        pnl_Alteravel.Enabled = False
                    End If
                    BotoesVisible(True)
                Else
                    InfoAlt = True
                    SavRegTest = True
                End If
            End If

        Catch
            MsgBox(Err.Number & " - " & ErrorToString(), MsgBoxStyle.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Loads the fuels and the vehicles and shows the first vehicle; with none, asks whether to
    ''' add one (SemVeiculos). Returns False if loading fails, after showing the error.
    ''' </summary>
    Public Function Iniform() As Boolean
        Dim SqlReader As SqlCeDataReader
        Dim Obj_C As C_CombosGUID

        Try
            ShowWaitCursor(True)

            BotoesVisible(True)

            FormIdiomas()

            ' -------------------- Carregamento da combo de combustíveis ------------------------------
            ' The five Aux_Combustivel rows, named by AuxComb_Res as the refuelling screen names them.
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            SqlReader = New SqlCeCommand("SELECT * FROM Aux_Combustivel ORDER BY AuxComb_Res", RenvotiaDBCE).ExecuteReader()
            cmb_Combustivel.Items.Clear()
            Do While SqlReader.Read()
                Obj_C = New C_CombosGUID
                Obj_C.Codigo = CType(SqlReader("AuxComb_Cod"), Guid)
                Select Case CInt(SqlReader("AuxComb_Res"))
                    Case 0
                        Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_Super")
                    Case 1
                        Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_95")
                    Case 2
                        Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_98")
                    Case 3
                        Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_Gasoleo")
                    Case 4
                        Obj_C.Descricao = LoadResGlobal.GetString(AppIdioma + "_GPL")
                End Select
                cmb_Combustivel.Items.Add(Obj_C)
            Loop
            SqlReader.Close()

            'Carregar a Tabela em memória
            Dt_Main.Clear()
            Adp_Main.SelectCommand = New SqlCeCommand("SELECT * FROM Veiculos WHERE del=0 " & MainTableSort, RenvotiaDBCE)
            Adp_Main.Fill(Dt_Main)

            ' The key lets SavInfo find a saved vehicle again (Rows.Find).
            Dt_Main.PrimaryKey = New DataColumn() {Dt_Main.Columns(MainTableKeys)}

            RenvotiaDBCE.Close()
            ShowWaitCursor(False)

            'Verificar se a tabela está vazia
            If Dt_Main.Rows.Count = 0 Then
                SemVeiculos()
            Else
                RegNum = 0
                MostraRegistos()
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
            RenvotiaDBCE.Close()
            ShowWaitCursor(False)
        End Try

    End Function

    ''' <summary>
    ''' True is browse mode (New/Delete). False is edit mode (Save/Cancel). The two pairs are never
    ''' visible at the same time.
    ''' </summary>
    Private Sub BotoesVisible(ByRef ActivarNovo As Boolean)

        bt_Delete.Visible = ActivarNovo
        bt_Cancel.Visible = Not ActivarNovo
        bt_Save.Visible = Not ActivarNovo
        bt_New.Visible = ActivarNovo

    End Sub

#End Region

#Region " Eventos dos Controlos "

    ''' <summary>
    ''' The first edit of a shown vehicle switches the toolbar to Save/Cancel.
    ''' </summary>
    Private Sub MarcaAlteracao()
        If Not InfoAlt Then
            InfoAlt = True
            BotoesVisible(False)
        End If
    End Sub

    Private Sub CmbSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmb_Combustivel.SelectedIndexChanged
        If MostraReg = False Then MarcaAlteracao()
    End Sub

    Private Sub txb_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Matricula.KeyPress, txb_Marca.KeyPress, txb_Modelo.KeyPress
        MarcaAlteracao()
    End Sub

    ''' <summary>
    ''' Month, year and distance boxes take digits and backspace only; MaxLength caps their size.
    ''' </summary>
    Private Sub txb_Int_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Mes.KeyPress, txb_Ano.KeyPress, txb_MesAq.KeyPress, txb_AnoAq.KeyPress, txb_KmIni.KeyPress, txb_RevKm.KeyPress, txb_OleoKm.KeyPress

        If (Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57) And Asc(e.KeyChar) <> 8 Then
            Microsoft.VisualBasic.Beep()
            e.Handled = True
            Exit Sub
        End If

        MarcaAlteracao()
    End Sub

    Private Sub txb_Dec_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Custo.KeyPress

        Dim Txt As TextBox = sender

        ' Accepted keys are digits (48–57), backspace (8) and one decimal separator.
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

        MarcaAlteracao()
    End Sub

    ''' <summary>
    ''' While a vehicle is new, the current odometer shows the initial reading it will start at.
    ''' </summary>
    Private Sub txb_KmIni_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_KmIni.TextChanged
        If RegNovo Then txb_Km.Text = txb_KmIni.Text
    End Sub

    Sub FormIdiomas()

        Me.Text = LoadResGeral.GetString(AppIdioma & "_Veiculos")
        lbl_Matricula.Text = LoadResLocal.GetString(AppIdioma & "_Matricula") & ":"
        lbl_Marca.Text = LoadResLocal.GetString(AppIdioma & "_Marca") & ":"
        lbl_Modelo.Text = LoadResLocal.GetString(AppIdioma & "_Modelo") & ":"
        lbl_Combust.Text = LoadResGlobal.GetString(AppIdioma & "_Combustivel") & ":"
        lbl_Data.Text = LoadResLocal.GetString(AppIdioma & "_DataMatricula") & ":"
        lbl_DataAq.Text = LoadResLocal.GetString(AppIdioma & "_DataAquisicao") & ":"
        lbl_Custo.Text = LoadResGlobal.GetString(AppIdioma & "_ValCusto") & ":"
        lbl_OdomIni.Text = LoadResLocal.GetString(AppIdioma & "_OdomIni") & ":"
        lbl_Odometro.Text = LoadResGeral.GetString(AppIdioma & "_Odometro") & ":"
        lbl_Revisao.Text = LoadResLocal.GetString(AppIdioma & "_Revisao") & ":"
        lbl_Oleo.Text = LoadResLocal.GetString(AppIdioma & "_Oleo") & ":"

        ' The unit labels use the plain keys "Km" or "Mi", chosen by App_Km.
        Dim Unidade As String
        If App_Km Then
            Unidade = LoadResGeral.GetString("Km")
        Else
            Unidade = LoadResGeral.GetString("Mi")
        End If
        lbl_Un1.Text = Unidade
        lbl_Un2.Text = Unidade
        lbl_Un3.Text = Unidade
        lbl_Un4.Text = Unidade

    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick

        ' These indices follow the Add order in ConfigToolbar. Slots 4, 5, 10 and 11 are the blank
        ' buttons and the separators.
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
                'Up
            Case 12
                pic_Up_Click(Nothing, Nothing)
                'Down
            Case 13
                pic_Down_Click(Nothing, Nothing)
        End Select

    End Sub

    Private Sub txb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Matricula.GotFocus, txb_Marca.GotFocus, txb_Modelo.GotFocus, txb_Mes.GotFocus, txb_Ano.GotFocus, txb_MesAq.GotFocus, txb_AnoAq.GotFocus, txb_Custo.GotFocus, txb_KmIni.GotFocus, txb_RevKm.GotFocus, txb_OleoKm.GotFocus
        Try
            InPanel.Enabled = True
        Catch
            ' Errors numbered 5 are ignored without a message. Any other error is shown.
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    Private Sub txb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Matricula.LostFocus, txb_Marca.LostFocus, txb_Modelo.LostFocus, txb_Mes.LostFocus, txb_Ano.LostFocus, txb_MesAq.LostFocus, txb_AnoAq.LostFocus, txb_Custo.LostFocus, txb_KmIni.LostFocus, txb_RevKm.LostFocus, txb_OleoKm.LostFocus
        Try
            InPanel.Enabled = False
        Catch
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' With the soft keyboard up, the fields panel shrinks to the desktop left above it and is
    ''' scrolled so that the focused field stays in sight; Up/Down on the toolbar scroll it by hand.
    ''' </summary>
    Private Sub InPanel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InPanel.EnabledChanged
        Try
            If InPanel.Enabled = True Then
                pnl_Alteravel.Height = InPanel.VisibleDesktop.Height - pnl_Alteravel.Top
                Dim Baixo As Boolean = False
                For Each Ctl As Control In pnl_Principal.Controls
                    If Ctl.Focused AndAlso Ctl.Bottom > pnl_Alteravel.Height Then Baixo = True
                Next
                If Baixo Then
                    pic_Up_Click(Nothing, Nothing)
                Else
                    pic_Down_Click(Nothing, Nothing)
                End If
                bt_Sep2.Visible = True
            Else
                pnl_Alteravel.Height = pnl_Principal.Height
                pnl_Principal.Top = 0
                bt_Up.Visible = False
                bt_Down.Visible = False
                bt_Sep2.Visible = False
            End If
        Catch
            If Err.Number <> 5 Then
                MsgBox(Err.Description)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The Add order fixes the button indices used in ToolBar1_ButtonClick, the same as on the
    ''' expenses screen. Image indices 0–9 refer to the ten images loaded into ImageList1.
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
        ' Save and Cancel start hidden because the form opens in browse mode.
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
