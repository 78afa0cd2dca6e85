' Configures and launches synchronisation between the device's local SQL Server CE database
' (RenvotiaDBCE) and a SQL Server database on a PC (RenvotiaDB). On load, the server and database
' names come from the local App_Config row, and the server name is replaced by a registry value
' when one can be read. The Test button opens the shared server connection and writes the names
' back to App_Config. Each action confirms with the user, connects silently if needed, and hands
' the work to a new F_Sync form. This form closes when that work reports success, and both shared
' connections are closed after every action and when the form closes.
Imports System.ComponentModel
Imports OpenNETCF.WinAPI
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' The form has two views. pnl_Principal holds the actions, and hiding it exposes the connection
''' settings; closing the form while the settings are shown returns to the actions instead of
''' closing.
''' </summary>
Public Class F_Sincronizacao

    ''' <summary>
    ''' Holds this form's own strings. Every key is built as AppIdioma &amp; a suffix, so the same
    ''' suffix picks the text for the current language.
    ''' </summary>
    Public LoadResLocal As System.Resources.ResourceManager
    ''' <summary>
    ''' Holds the result of the last bt_Connect_Click. Action handlers read it right after calling
    ''' that method to decide whether to continue. Every failure path sets it to False, and it
    ''' becomes True only after both the server open and the local save succeed.
    ''' </summary>
    Dim BDConnect As Boolean ' apanhar erros de ligaçao
    ''' <summary>
    ''' When False, the next bt_Connect_Click skips its success box. That method's Finally block
    ''' always sets it back to True.
    ''' </summary>
    Dim showMSG As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_SincronizacaoRes", Me.GetType.Module.Assembly)
        ' Must run after InitializeComponent, because it uses the designer-created toolbar buttons
        ' and ImageList1.
        ConfigToolbar()

    End Sub

    ''' <summary>
    ''' Hides the action panel to reveal the settings. It has no Handles clause: the toolbar Config
    ''' button calls it, and so do the action handlers when a name is missing.
    ''' </summary>
    Private Sub pic_ConfigBD_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        pnl_Principal.Visible = False
    End Sub

    Private Sub bt_Connect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Connect.Click
        ' Compares trimmed text. A whitespace-only server name passes the untrimmed checks in the
        ' action handlers but fails here, so BDConnect ends up False and the calling handler
        ' exits.
        If txb_BaseDados.Text.Trim <> "" And txb_Servidor.Text.Trim <> "" Then
            Try
                Dim CmdSql As SqlCeCommand
                Try
                    M_FuncoesGerais.ShowWaitCursor(True)
                    ' Cria nova ligaçao ao servidor; a do teste anterior é fechada
                    If Not IsNothing(RenvotiaDB) Then RenvotiaDB.Close()
                    ' Builds the connection string from the trimmed names with a 30-second connect
                    ' timeout. For example, server SRV and database DB give "data source=SRV; ...
                    ' initial catalog=DB; ...", and the credentials come from the two EncDec
                    ' calls.
                    RenvotiaDB = New SqlConnection("data source=" & txb_Servidor.Text.Trim & "; user id= " & EncDec("<encoded-user-id>", 3) & "; password= " & EncDec("<encoded-password>", 3) & "; initial catalog=" & txb_BaseDados.Text.Trim & "; persist security info=True;packet size=4096; Connect Timeout = 30;")
                    RenvotiaDB.Open()

                    ' The success box appears as soon as the server opens, before the names are
                    ' saved locally, so a later SqlCeException can follow it.
                    If showMSG Then
                        MsgBox(LoadResLocal.GetString(AppIdioma & "_LigacaoOk"), MsgBoxStyle.Information)
                    End If
                    ' SQL CE binds "?" placeholders by position, so @Servidor must be added before
                    ' @BaseDados; the parameter names themselves are not used for matching. With
                    ' no WHERE clause, every App_Config row is updated, matching Load's use of a
                    ' single config row.
                    CmdSql = New SqlCeCommand("UPDATE App_Config SET AppCon_ServidorPC = ?, AppCon_BDPC = ?", RenvotiaDBCE)
                    CmdSql.Parameters.Add("@Servidor", txb_Servidor.Text.Trim)
                    CmdSql.Parameters.Add("@BaseDados", txb_BaseDados.Text.Trim)
                    ' The local connection is opened only when it is closed, and it is closed
                    ' again right after the update so it is not held open between actions.
                    If RenvotiaDBCE.State = ConnectionState.Closed Then
                        RenvotiaDBCE.Open()
                    End If
                    CmdSql.ExecuteNonQuery()
                    RenvotiaDBCE.Close()

                    ' Showing the panel here means a successful test made from the settings view
                    ' switches back to the actions.
                    BDConnect = True
                    pnl_Principal.Visible = True
                Catch exp As SqlException
                    BDConnect = False
                    ' The error number picks the second line of text. 17 uses the server text, 6
                    ' or 4060 use the database text, and anything else uses the driver's message.
                    ' For example, 4060 shows the _ErroConn text, a blank line, then "4060 - "
                    ' followed by the _ErroBD text.
                    If exp.Number = 17 Then
                        MsgBox(LoadResLocal.GetString(AppIdioma & "_ErroConn") & vbNewLine & vbNewLine & exp.Number & " - " & LoadResLocal.GetString(AppIdioma & "_ErroServer"), MsgBoxStyle.Critical)
                    ElseIf exp.Number = 6 Or exp.Number = 4060 Then
                        MsgBox(LoadResLocal.GetString(AppIdioma & "_ErroConn") & vbNewLine & vbNewLine & exp.Number & " - " & LoadResLocal.GetString(AppIdioma & "_ErroBD"), MsgBoxStyle.Critical)
                    Else
                        MsgBox(LoadResLocal.GetString(AppIdioma & "_ErroConn") & vbNewLine & vbNewLine & exp.Number & " - " & exp.Message, MsgBoxStyle.Critical)
                    End If
                    ' Clearing the connection makes the next action reconnect through this method
                    ' instead of reusing a failed one.
                    RenvotiaDB = Nothing
                Catch exp As SqlCeException
                    BDConnect = False
                    MsgBox(exp.NativeError & " - " & exp.Message, MsgBoxStyle.Critical)
                    ' The server connection opened before the local save failed, so it is closed.
                    RenvotiaDB.Close()
                    RenvotiaDB = Nothing
                Catch
                    ' Nao conseguiu ligar a BDados
                    BDConnect = False
                    ' Any other exception is reported through the Err object's number and
                    ' description.
                    MsgBox(Err.Number & " - " & Err.Description, MsgBoxStyle.Exclamation)
                    If Not IsNothing(RenvotiaDB) Then RenvotiaDB.Close()
                    RenvotiaDB = Nothing
                End Try
            Finally
                ' Runs after success and after every catch, so the wait cursor is always cleared
                ' and the next call reports success again unless a caller suppresses it.
                M_FuncoesGerais.ShowWaitCursor(False)
                showMSG = True
            End Try
        Else
            ' Setting BDConnect to False here makes a silent caller stop after the validation
            ' message.
            BDConnect = False
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Validar"), MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' The send flow needs both names to be non-empty and two confirmations. Both default to No
    ''' (DefaultButton2), and the second uses the critical icon.
    ''' </summary>
    Private Sub pic_Enviar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Enviar.Click, lbl_InfoSend.Click

        ' When a name is missing, the form switches to the settings view instead of sending.
        If txb_BaseDados.Text = "" Or txb_Servidor.Text = "" Then
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Validar"), MsgBoxStyle.Exclamation)
            pic_ConfigBD_Click(Nothing, Nothing)

        ElseIf MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGEnviar"), vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
            Exit Sub
        Else
            If MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGEnviar2"), vbNewLine), MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                Try
                    ' An existing RenvotiaDB is reused without reconnecting. The catch blocks in
                    ' bt_Connect_Click reset it to Nothing, so a failed attempt is retried on the
                    ' next action.
                    If IsNothing(RenvotiaDB) Then
                        ' Suppresses the success box during this silent connect; bt_Connect_Click
                        ' sets showMSG back to True, so a later Test click reports again.
                        showMSG = False
                        bt_Connect_Click(Nothing, Nothing)
                        If Not BDConnect Then
                            Exit Sub
                        End If
                    End If

                    M_FuncoesGerais.ShowWaitCursor(True)
                    ' A new F_Sync is created for each action. Iniform runs before Show, and
                    ' DoEvents lets the new form draw before Enviar runs on this thread.
                    Dim Send As F_Sync = New F_Sync
                    Send.Iniform()
                    Send.Show()
                    M_FuncoesGerais.ShowWaitCursor(False)
                    Application.DoEvents()
                    ' A True result closes this form; False leaves it open so the user can try
                    ' again.
                    If Send.Enviar Then
                        Me.Close()
                    End If
                Catch ex As Exception
                    M_FuncoesGerais.ShowWaitCursor(False)
                    MsgBox(Err.Number & "-" & ex.Message, MsgBoxStyle.Critical)
                Finally
                    ' Exit Sub inside the Try still runs this block, so both connections are
                    ' closed after success, after an error, and after a failed connect.
                    If Not IsNothing(RenvotiaDB) Then
                        RenvotiaDB.Close()
                    End If
                    If Not IsNothing(RenvotiaDBCE) Then
                        RenvotiaDBCE.Close()
                    End If
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same pattern as sending, but F_Sync.ClearPC does the work.
    ''' </summary>
    Private Sub pic_LimparPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_ApagarPC.Click, lbl_InfoDelPC.Click
        If txb_BaseDados.Text = "" Or txb_Servidor.Text = "" Then
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Validar"), MsgBoxStyle.Exclamation)
            pic_ConfigBD_Click(Nothing, Nothing)

        ElseIf MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGApagarPC"), vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
            Exit Sub
        Else
            If MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGApagarPC2"), vbNewLine), MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                Try
                    If IsNothing(RenvotiaDB) Then
                        showMSG = False
                        bt_Connect_Click(Nothing, Nothing)
                        If Not BDConnect Then
                            Exit Sub
                        End If
                    End If

                    M_FuncoesGerais.ShowWaitCursor(True)
                    Dim DelPC As F_Sync = New F_Sync
                    DelPC.Iniform()
                    DelPC.Show()
                    M_FuncoesGerais.ShowWaitCursor(False)
                    Application.DoEvents()

                    ' Only a True result from ClearPC closes this form.
                    If DelPC.ClearPC Then
                        Me.Close()
                    End If
                Catch ex As Exception
                    M_FuncoesGerais.ShowWaitCursor(False)
                    MsgBox(Err.Number & "-" & ex.Message, MsgBoxStyle.Critical)
                Finally
                    If Not IsNothing(RenvotiaDB) Then
                        RenvotiaDB.Close()
                    End If
                    If Not IsNothing(RenvotiaDBCE) Then
                        RenvotiaDBCE.Close()
                    End If
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation only once, and any answer other than Yes cancels.
    ''' </summary>
    Private Sub pic_Sync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Sync.Click, lbl_InfoSync.Click
        If txb_BaseDados.Text = "" Or txb_Servidor.Text = "" Then
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Validar"), MsgBoxStyle.Exclamation)
            pic_ConfigBD_Click(Nothing, Nothing)

        ElseIf MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGSync"), vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) <> MsgBoxResult.Yes Then
            Exit Sub
        Else
            Try
                If IsNothing(RenvotiaDB) Then
                    showMSG = False
                    bt_Connect_Click(Nothing, Nothing)
                    If Not BDConnect Then
                        Exit Sub
                    End If
                End If

                M_FuncoesGerais.ShowWaitCursor(True)
                Dim Sync As F_Sync = New F_Sync
                Sync.Iniform()
                Sync.Show()
                M_FuncoesGerais.ShowWaitCursor(False)
                Application.DoEvents()

                ' Only a True result from F_Sync.Sync closes this form.
                If Sync.Sync Then
                    Me.Close()
                End If
            Catch ex As Exception
                M_FuncoesGerais.ShowWaitCursor(False)
                MsgBox(Err.Number & "-" & ex.Message, MsgBoxStyle.Critical)
            Finally
                If Not IsNothing(RenvotiaDB) Then
                    RenvotiaDB.Close()
                End If
                If Not IsNothing(RenvotiaDBCE) Then
                    RenvotiaDBCE.Close()
                End If
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Does not check the server names or connect first, but still asks twice and still closes any
    ''' existing server connection in Finally.
    ''' </summary>
    Private Sub pic_LimparPPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_ApagarPPC.Click, lbl_InfoDelPPC.Click

        If MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGApagarPPC"), vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
            Exit Sub
        Else
            If MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGApagarPPC2"), vbNewLine), MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                Try

                    M_FuncoesGerais.ShowWaitCursor(True)
                    Dim DelPPC As F_Sync = New F_Sync

                    DelPPC.Iniform()
                    DelPPC.Show()

                    M_FuncoesGerais.ShowWaitCursor(False)
                    Application.DoEvents()

                    If DelPPC.ClearPocket Then
                        Me.Close()
                    End If

                Catch ex As Exception
                    M_FuncoesGerais.ShowWaitCursor(False)
                    MsgBox(Err.Number & "-" & ex.Message, MsgBoxStyle.Critical)
                Finally
                    If Not IsNothing(RenvotiaDB) Then
                        RenvotiaDB.Close()
                    End If
                    If Not IsNothing(RenvotiaDBCE) Then
                        RenvotiaDBCE.Close()
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same connect, F_Sync, close-on-True pattern, with F_Sync.Receber doing the work.
    ''' </summary>
    Private Sub pic_Receber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Receber.Click, lbl_InfoReceive.Click
        If txb_BaseDados.Text = "" Or txb_Servidor.Text = "" Then
            MsgBox(LoadResLocal.GetString(AppIdioma & "_Validar"), MsgBoxStyle.Exclamation)
            pic_ConfigBD_Click(Nothing, Nothing)

        ElseIf MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGReceber"), vbNewLine), MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
            Exit Sub
        Else
            If MsgBox(SubstituirTexto(LoadResLocal.GetString(AppIdioma & "_MSGReceber2"), vbNewLine), MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                Try

                    If IsNothing(RenvotiaDB) Then
                        showMSG = False
                        bt_Connect_Click(Nothing, Nothing)
                        If Not BDConnect Then
                            Exit Sub
                        End If
                    End If
                    M_FuncoesGerais.ShowWaitCursor(True)
                    Dim sinc As F_Sync = New F_Sync

                    sinc.Iniform()
                    sinc.Show()

                    M_FuncoesGerais.ShowWaitCursor(False)
                    Application.DoEvents()

                    If sinc.Receber() Then
                        Me.Close()
                    End If

                Catch ex As Exception
                    M_FuncoesGerais.ShowWaitCursor(False)
                    MsgBox(Err.Number & "-" & ex.Message, MsgBoxStyle.Critical)
                Finally
                    If Not IsNothing(RenvotiaDB) Then
                        RenvotiaDB.Close()
                    End If
                    If Not IsNothing(RenvotiaDBCE) Then
                        RenvotiaDBCE.Close()
                    End If
                End Try


            End If
        End If


    End Sub

    ''' <summary>
    ''' The pictures choose the direction through the combo, so SyncOrder is updated only by the
    ''' SelectedIndexChanged handler.
    ''' </summary>
    Private Sub pic_PC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_PC.Click
        cmb_Sentido.SelectedIndex = 0
    End Sub

    Private Sub pic_PPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_PPC.Click
        cmb_Sentido.SelectedIndex = 1
    End Sub

    Private Sub cmb_Sentido_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Sentido.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected; the guard keeps SyncOrder at the last
        ' valid direction.
        If cmb_Sentido.SelectedIndex > -1 Then
            SyncOrder = cmb_Sentido.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' InPanel is enabled while either name box has focus and disabled on LostFocus. Any exception
    ''' from it is ignored.
    ''' </summary>
    Private Sub txb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Servidor.GotFocus, txb_BaseDados.GotFocus
        Try
            InPanel.Enabled = True
        Catch
        End Try

    End Sub

    Private Sub txb_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Servidor.LostFocus, txb_BaseDados.LostFocus
        Try
            InPanel.Enabled = False
        Catch
        End Try

    End Sub

    Private Sub F_Sincronizacao_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When this changes the selection, the SelectedIndexChanged handler copies 0 into
        ' SyncOrder.
        cmb_Sentido.SelectedIndex = 0
        FormIdiomas()

        Dim CmdSql As SqlCeCommand
        Dim Rdr As SqlCeDataReader
        ' Devolve a configuração da base de dados
        CmdSql = New SqlCeCommand("SELECT AppCon_ServidorPC, AppCon_BDPC FROM App_Config", RenvotiaDBCE)
        If RenvotiaDBCE.State = ConnectionState.Closed Then
            RenvotiaDBCE.Open()
        End If
        Rdr = CmdSql.ExecuteReader()
        Rdr.Read()
        txb_Servidor.Text = Rdr("AppCon_ServidorPC").ToString.Trim
        txb_BaseDados.Text = Rdr("AppCon_BDPC").ToString.Trim

        Rdr.Close()
        ' The local connection is closed after loading; later handlers reopen it only when it is
        ' closed.
        RenvotiaDBCE.Close()

        'Buscar o nome do PC servidor no registo
        Try
            Dim oKey As OpenNETCF.WinAPI.Registry.RegKey = Nothing
            Dim oKey2 As OpenNETCF.WinAPI.Registry.RegKey = Nothing
            Dim oKey3 As OpenNETCF.WinAPI.Registry.RegKey = Nothing
            Dim oKey4 As OpenNETCF.WinAPI.Registry.RegKey = Nothing
            Dim RetVal As Integer, RetVal2 As Integer, RetVal3 As Integer

            oKey = New OpenNETCF.WinAPI.Registry.RegKey
            oKey2 = New OpenNETCF.WinAPI.Registry.RegKey
            oKey3 = New OpenNETCF.WinAPI.Registry.RegKey
            oKey4 = New OpenNETCF.WinAPI.Registry.RegKey
            ' RetVal and RetVal3 are overwritten as each key opens, so only the result of opening
            ' the P1 key (0 meaning success) decides whether the name is read.
            RetVal = RegKeySoftware.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software")
            RetVal = oKey.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Microsoft")
            RetVal2 = oKey2.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows CE Services")
            RetVal3 = oKey3.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows CE Services\Partners")
            RetVal3 = oKey4.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows CE Services\Partners\P1")

            If (RetVal3 = 0) Then
                Dim cServidor As String
                Try
                    ' Reads PName with a 255 length limit and replaces the App_Config server name.
                    ' If the read throws, the App_Config value stays.
                    oKey4.QueryValue(cServidor, "PName", 255)
                    txb_Servidor.Text = cServidor

                Catch ex As Exception
                End Try

            End If

        Catch exce As Exception
            ' A registry failure is reported, but the form still finishes loading with the
            ' App_Config values.
            MsgBox(exce.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Closing while the settings view is shown cancels the close and returns to the actions. Only
    ''' a close from the actions view closes both shared connections.
    ''' </summary>
    Private Sub F_Sincronizacao_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If Not pnl_Principal.Visible Then
            e.Cancel = True
            pnl_Principal.Visible = True
            Me.Refresh()
            Me.Show()
        Else
            If Not IsNothing(RenvotiaDBCE) Then
                RenvotiaDBCE.Close()
            End If
            If Not IsNothing(RenvotiaDB) Then
                RenvotiaDB.Close()
            End If

        End If


    End Sub

#Region "Toolbar"
    Private Sub ToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar.ButtonClick
        ' The indexes follow the order the buttons are added in ConfigToolbar: 0 is Config, 1 is
        ' the separator and does nothing, 2 is Help.
        Select Case ToolBar.Buttons.IndexOf(e.Button)
            Case 0 'Config
                pic_ConfigBD_Click(Nothing, Nothing)
            Case 1
            Case 2 'Ajuda
                Try
                    ' The help file name depends on the language. For example, AppIdioma EN opens
                    ' Utils_EN.htm from the application folder.
                    OpenNETCF.WinAPI.Core.ShellExecute(GetAppPath() & "Utils_" & AppIdioma & ".htm", "")
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
        End Select
    End Sub

#End Region

#Region "Idiomas"
    ''' <summary>
    ''' The window title comes from LoadResGeral and everything else from LoadResLocal. The server
    ''' and database labels get a trailing colon.
    ''' </summary>
    Public Sub FormIdiomas()
        Me.Text = LoadResGeral.GetString(AppIdioma & "_Sincronizacao")
        lbl_BD.Text = LoadResLocal.GetString(AppIdioma & "_BaseDados") & ":"
        lbl_Info.Text = LoadResLocal.GetString(AppIdioma & "_Info")
        lbl_InfoBD.Text = LoadResLocal.GetString(AppIdioma & "_InfoBD")
        lbl_SentidoSync.Text = LoadResLocal.GetString(AppIdioma & "_SentidoSinc")
        lbl_Servidor.Text = LoadResLocal.GetString(AppIdioma & "_Servidor") & ":"
        lbl_InfoReceive.Text = LoadResLocal.GetString(AppIdioma & "_InfoReceive")
        lbl_InfoSend.Text = LoadResLocal.GetString(AppIdioma & "_InfoSend")
        lbl_InfoSync.Text = LoadResLocal.GetString(AppIdioma & "_InfoSync")
        lbl_InfoDelPC.Text = LoadResLocal.GetString(AppIdioma & "_InfoDelPC")
        lbl_InfoDelPPC.Text = LoadResLocal.GetString(AppIdioma & "_InfoDelPPC")
        lbl_MobilePC.Text = LoadResLocal.GetString(AppIdioma & "_MobilePC")
        bt_Connect.Text = LoadResLocal.GetString(AppIdioma & "_Testar")

    End Sub
#End Region

    ''' <summary>
    ''' The buttons are added in the order ToolBar_ButtonClick relies on. Image 0 goes to Config and
    ''' image 1 to Help, and the separator has no image.
    ''' </summary>
    Private Sub ConfigToolbar()
        ToolBar.Buttons.Add(Me.bt_Config)
        ToolBar.Buttons.Add(Me.bt_Sep)
        ToolBar.Buttons.Add(Me.bt_Ajuda)

        ToolBar.ImageList = ImageList1
        bt_Config.ImageIndex = 0
        bt_Sep.Style = ToolBarButtonStyle.Separator
        bt_Ajuda.ImageIndex = 1
    End Sub

End Class
