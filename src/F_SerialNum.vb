' A form that collects a three-part product identification code and, in activation mode, either a
' two-part activation code or an online activation, then closes with fResult telling the caller
' whether it succeeded. The mode is held in emAtivacao, which only Iniform sets, so Iniform must
' run before the form loads. Without it, the form first shows a language panel, and the choice
' made there sets AppIdioma. Key handlers cap each box's length, force upper case and move focus
' along the boxes. The online path sends the device ID and gProdID to a web service and stores the
' returned code in a hidden file and the registry.
Option Explicit On 

Imports OpenNETCF.WinAPI
Imports System

Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Imports System.Text

Public Class F_SerialNum

    ''' <summary>
    ''' Set True only by a successful OK or online activation and False by Cancel; the caller reads
    ''' it after the form closes, and it stays False if the form is closed any other way.
    ''' </summary>
    Public fResult As Boolean
    ''' <summary>
    ''' False unless Iniform ran; SerialNum_Load reads it once to choose which panels and controls
    ''' appear.
    ''' </summary>
    Private emAtivacao As Boolean
    ''' <summary>
    ''' Web service proxy, created fresh for each online attempt and released in that attempt's
    ''' Finally block.
    ''' </summary>
    Private Server As ws_Activacao.GerarCodigos
    ''' <summary>
    ''' Created only in activation mode; pic_OnLine_Click relies on it, and pic_OnLine is visible
    ''' only in that mode.
    ''' </summary>
    Private m_Progress As SynoVo.ProgressControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub SerialNum_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.WindowState = FormWindowState.Maximized
        Me.Text = "Kilometer v2.1"

        pnl_Codigo.Visible = emAtivacao
        pnl_Idioma.Visible = Not emAtivacao

        pic_OnLine.Visible = emAtivacao

        If emAtivacao Then

            Dim sProdId() As String

            m_Progress = New SynoVo.ProgressControl
            m_Progress.Top = 94
            Me.Controls.Add(m_Progress)

            ' gProdID is split on hyphens and needs at least three parts or the indexing throws;
            ' e.g. "ABCD-12345-67890" fills the boxes with "ABCD", "12345" and "67890".
            If gProdID.Trim <> "" Then
                sProdId = gProdID.Split("-"c)
                txb_Cod1.Text = sProdId(0)
                txb_Cod2.Text = sProdId(1)
                txb_Cod3.Text = sProdId(2)
            Else
                txb_Cod1.Text = ""
                txb_Cod2.Text = ""
                txb_Cod3.Text = ""
            End If

            ' The device ID from CalcularID is split the same way, and its first two parts go to
            ' the PDA boxes.
            sProdId = CalcularID().Split("-"c)

            txb_PDA1.Text = sProdId(0)
            txb_PDA2.Text = sProdId(1)

            ' If a resource string is missing, the exception is swallowed and the labels keep
            ' their designer text.
            Try
                label_Produto.Text = LoadResGlobal.GetString(AppIdioma + "_ProdID") + ":"
                label_PDA.Text = LoadResGlobal.GetString(AppIdioma + "_PPCID") + ":"
            Catch ex As Exception

            End Try

        Else

            ' In language-selection mode only the product code is entered, so the activation and
            ' device-ID controls are hidden.
            txb_Active1.Visible = False
            txb_Active2.Visible = False
            lbl_Active.Visible = False
            lbl_ProdId.Visible = False
            label_Act.Visible = False
            label_PDA.Visible = False
            lbl_Sep.Visible = False
            txb_PDA2.Visible = False
            txb_PDA1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Once the box holds 6 characters, any key except backspace (character code 8) is swallowed
    ''' and focus jumps to txb_Active2; with a selection present, the key passes through so it can
    ''' replace the selected text.
    ''' </summary>
    Private Sub txb_Active1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Active1.KeyPress
        If Me.txb_Active1.Text.Length >= 6 Then
            If Asc(e.KeyChar) <> 8 Then
                If Me.txb_Active1.SelectionLength = 0 Then
                    e.Handled = True
                    Me.txb_Active2.Focus()
                    Exit Sub
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigning Text resets the caret, so the selection is saved before the upper-casing and
    ''' restored after it; e.g. typing "a" at position 2 leaves the caret at 3.
    ''' </summary>
    Private Sub txb_Active1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Active1.KeyUp
        Dim pos, len As Integer
        pos = txb_Active1.SelectionStart
        len = txb_Active1.SelectionLength
        If txb_Active1.Text.Length >= 6 Then
            Me.txb_Active2.Focus()
        End If

        txb_Active1.Text = txb_Active1.Text.ToUpper
        txb_Active1.SelectionStart = pos
        txb_Active1.SelectionLength = len
    End Sub

    ''' <summary>
    ''' Same rule as txb_Active1 with a limit of 4; e.g. a fifth key typed into "ABCD" is dropped
    ''' and focus moves to txb_Cod2.
    ''' </summary>
    Private Sub txb_Cod1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Cod1.KeyPress
        If Me.txb_Cod1.Text.Length >= 4 Then
            If Asc(e.KeyChar) <> 8 Then
                If Me.txb_Cod1.SelectionLength = 0 Then
                    e.Handled = True
                    Me.txb_Cod2.Focus()
                    Exit Sub
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Limit of 5 for the middle part; extra keys move focus on to txb_Cod3.
    ''' </summary>
    Private Sub txb2_Max5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Cod2.KeyPress
        If Me.txb_Cod2.Text.Length >= 5 Then
            If Asc(e.KeyChar) <> 8 Then
                If Me.txb_Cod2.SelectionLength = 0 Then
                    e.Handled = True
                    Me.txb_Cod3.Focus()
                    Exit Sub
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Last box: past 5 characters, extra keys are simply dropped with no focus change.
    ''' </summary>
    Private Sub txb3_Max4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txb_Cod3.KeyPress
        If Me.txb_Cod3.Text.Length >= 5 Then
            If Asc(e.KeyChar) <> 8 Then
                If Me.txb_Cod3.SelectionLength = 0 Then
                    e.Handled = True
                    Exit Sub
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses sender rather than a named box, but the focus jump still targets txb_Cod2 at 4
    ''' characters.
    ''' </summary>
    Private Sub txb_Cod1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Cod1.KeyUp
        Dim txb As TextBox
        Dim pos, len As Integer
        txb = CType(sender, TextBox)
        pos = txb.SelectionStart
        len = txb.SelectionLength
        If txb.Text.Length >= 4 Then
            Me.txb_Cod2.Focus()
        End If

        txb.Text = txb.Text.ToUpper
        txb.SelectionStart = pos
        txb.SelectionLength = len
    End Sub

    ''' <summary>
    ''' The last box has nowhere to move focus, so only the upper-casing and selection restore take
    ''' effect.
    ''' </summary>
    Private Sub txb_Cod3_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Cod3.KeyUp
        Dim txb As TextBox
        Dim pos, len As Integer
        txb = CType(sender, TextBox)
        pos = txb.SelectionStart
        len = txb.SelectionLength
        If txb.Text.Length >= 5 Then
        End If

        txb.Text = txb.Text.ToUpper
        txb.SelectionStart = pos
        txb.SelectionLength = len
    End Sub

    Private Sub txb_Cod2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Cod2.KeyUp
        Dim txb As TextBox
        Dim pos, len As Integer
        txb = CType(sender, TextBox)
        pos = txb.SelectionStart
        len = txb.SelectionLength
        If txb.Text.Length >= 5 Then
            Me.txb_Cod3.Focus()
        End If

        txb.Text = txb.Text.ToUpper
        txb.SelectionStart = pos
        txb.SelectionLength = len
    End Sub

    ''' <summary>
    ''' Selecting all on focus lets typing replace a whole part at once; it also re-enables InPanel,
    ''' which the OK and Cancel paths disable.
    ''' </summary>
    Private Sub txbs_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txb_Cod1.GotFocus, txb_Cod2.GotFocus, txb_Cod3.GotFocus, txb_Active2.GotFocus, _
     txb_Active1.GotFocus
        Dim txb As TextBox
        txb = CType(sender, TextBox)
        txb.SelectAll()
        Me.InPanel.Enabled = True
    End Sub

    ''' <summary>
    ''' Enter in any code box acts as OK; pic_Ok_Click does not use its sender or arguments, so
    ''' Nothing is passed.
    ''' </summary>
    Private Sub txbs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txb_Cod1.KeyDown, txb_Cod2.KeyDown, txb_Cod3.KeyDown, txb_Active2.KeyDown, _
     txb_Active1.KeyDown
        If e.KeyData = Keys.Enter Then
            pic_Ok_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The boxes are joined with hyphens, e.g. "ABCD", "12345", "67890" become "ABCD-12345-67890".
    ''' Activation mode also requires ValidarActiveNumber to accept "part1-part2". DoEvents lets the
    ''' disabled panel repaint before Close.
    ''' </summary>
    Private Sub pic_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Ok.Click
        PlayWave(1)
        Dim msg As String
        If emAtivacao Then
            If ValidarSerialNumber(txb_Cod1.Text & "-" & txb_Cod2.Text & "-" & txb_Cod3.Text, True) Then
                If ValidarActiveNumber(txb_Active1.Text & "-" & txb_Active2.Text) Then
                    fResult = True
                    Me.InPanel.Enabled = False
                    System.Windows.Forms.Application.DoEvents()
                    Me.Close()
                Else
                    MsgBox(LoadResGlobal.GetString(AppIdioma & "_CodInvalido"), 48)
                    Me.txb_Active1.Focus()
                End If
            Else
                ' The message is chosen from AppIdioma, and only "pt" and "en" are handled.
                If AppIdioma = "pt" Then
                    msg = "Código de Identificação do Produto Inválido!"
                ElseIf AppIdioma = "en" Then
                    msg = "Invalid Product Identification Code!"
                End If
                MsgBox(msg, 48)
                Me.txb_Cod1.Focus()
            End If
        Else
            If ValidarSerialNumber(txb_Cod1.Text & "-" & txb_Cod2.Text & "-" & txb_Cod3.Text, True) Then
                fResult = True
                Me.InPanel.Enabled = False
                System.Windows.Forms.Application.DoEvents()
                Me.Close()
            Else
                ' Here the language comes from the radio buttons, because pic_OKIdioma_Click may
                ' not have run yet.
                If rb_PT.Checked Then
                    msg = "Código de Identificação do Produto Inválido!"
                ElseIf rb_EN.Checked Then
                    msg = "Invalid Product Identification Code!"
                End If
                MsgBox(msg, 48)
                Me.txb_Cod1.Focus()
            End If
        End If

    End Sub

    Private Sub pic_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Cancelar.Click
        PlayWave(1)
        fResult = False
        Me.InPanel.Enabled = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Swaps the language panel for the code panel and sets AppIdioma, which later resource lookups
    ''' and the cancel-button image name both depend on.
    ''' </summary>
    Private Sub pic_OKIdioma_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_OKIdioma.Click
        Me.pnl_Idioma.Visible = False
        Me.pnl_Codigo.Visible = True

        If rb_PT.Checked Then
            AppIdioma = "pt"
            Me.label_Produto.Text = "Introduza o Código de Identificação do Produto"
        ElseIf rb_EN.Checked Then
            AppIdioma = "en"
            Me.label_Produto.Text = "Please enter Product Identification Code"
        End If

        LoadImagem(pic_Cancelar, "bt_cancel_" + AppIdioma + ".jpg", True, "")

        Me.txb_Cod1.Focus()
        Me.InPanel.Enabled = True
    End Sub


    Private Sub pic_OnLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_OnLine.Click
        Dim strSerialNumber As String
        Dim fsActiv As FileStream
        Dim swActiv As StreamWriter

        If ValidarSerialNumber(txb_Cod1.Text & "-" & txb_Cod2.Text & "-" & txb_Cod3.Text, True) Then
            ' Four ticks match the progress steps: connect, activating, and the activating step
            ' after the file update.
            m_Progress.Ticks = 4

            m_Progress.Show()
            InPanel.Enabled = False

            m_Progress.NextPosition(LoadResGlobal.GetString(AppIdioma & "_Connect"))

            Try
                'Code to make the Web service call goes here.
                Server = New ws_Activacao.GerarCodigos
                ' Timeout is in milliseconds, so a silent server fails after 5 seconds as a
                ' WebException with status Timeout.
                Server.Timeout = 5000
                ' The service receives the device ID and gProdID, not the text typed into the
                ' boxes.
                strSerialNumber = Server.ActivacaoPPC(CalcularID().ToString, gProdID, "8135", CShort("0"))

                m_Progress.NextPosition(LoadResGlobal.GetString(AppIdioma & "_Activating"))

                ' A reply beginning with "-" is an error text, shown without its first character;
                ' Exit Sub still runs Finally, so the progress control closes. An empty reply
                ' makes Substring throw, and the general handler reports it.
                If strSerialNumber.Substring(0, 1) = "-" Then
                    MsgBox(strSerialNumber.Substring(1, strSerialNumber.Length - 1), MsgBoxStyle.Information)
                    Exit Sub
                End If

                ' Only when this file already exists is it deleted and rewritten with two lines,
                ' gProdID and then the returned code, each passed through EncDec with -3, and then
                ' marked hidden and system. If the file is absent, nothing is written, yet the
                ' success message still follows.
                If File.Exists("\Windows\ce_ap" & "KL".ToLower & ".dll") Then
                    File.Delete("\Windows\ce_ap" & "KL".ToLower & ".dll")
                    fsActiv = New FileStream("\Windows\ce_ap" & "KL".ToLower & ".dll", FileMode.OpenOrCreate, _
                   FileAccess.Write, FileShare.Write)
                    swActiv = New StreamWriter(fsActiv, System.Text.Encoding.Default)

                    swActiv.WriteLine(EncDec(gProdID, -3))
                    swActiv.WriteLine(EncDec(strSerialNumber, -3))

                    swActiv.Close()
                    fsActiv.Close()

                    Dim MeuficheiroNC As New System.IO.FileInfo("\Windows\ce_ap" & "KL".ToLower & ".dll")
                    MeuficheiroNC.Attributes = FileAttributes.Hidden Or FileAttributes.System

                    gActiveID = strSerialNumber

                    ' Each registry write has its own Try, so a failure of one skips neither the
                    ' other nor the success path.
                    Try
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", EncDec(gActiveID, -3), "ActiveID")
                    Catch ex As Exception
                    End Try

                    Try
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", False, "Block")
                    Catch ex As Exception
                    End Try

                End If

                m_Progress.NextPosition(LoadResGlobal.GetString(AppIdioma & "_Activating"))

                m_Progress.Close()
                MsgBox(LoadResGlobal.GetString(AppIdioma & "_ActivOK"), 64)

                fResult = True
                Me.InPanel.Enabled = False
                System.Windows.Forms.Application.DoEvents()
                Me.Close()
            Catch WEx As System.Net.WebException
                Dim msg As String
                Select Case WEx.Status
                    Case Net.WebExceptionStatus.ConnectFailure
                        msg = "Não foi possível estabelecer ligação ao Servidor ..."
                    Case Net.WebExceptionStatus.ReceiveFailure
                        msg = "Ocorreu um erro ao receber a Informação ..."
                    Case Net.WebExceptionStatus.SendFailure
                        msg = "Ocorreu um erro no envio da Informação ..."
                    Case Net.WebExceptionStatus.Timeout
                        msg = "Expirou o tempo de ligação ao servidor ..."
                    Case Else
                        msg = WEx.Message
                End Select
                MsgBox(Err.Number & " - " & msg & vbCrLf & vbCrLf & "WebException", 16)
            Catch ex As Exception
                MsgBox(Err.Number & " - " & ex.Message, 16)
            Finally
                Server.Abort()
                m_Progress.Close()
                Server = Nothing
                ShowWaitCursor(False)
            End Try
        Else
            MsgBox(LoadResGeral.GetString(AppIdioma & "_CodInvalido"), 48)
            Me.txb_Cod1.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Must be called before the form is shown, since it sets the mode that SerialNum_Load reads.
    ''' An empty AppIdioma defaults to "en", and the label and image then use English fixed values.
    ''' </summary>
    Public Function Iniform() As Boolean
        emAtivacao = True
        If AppIdioma <> "" Then
            Me.label_Act.Text = LoadResGlobal.GetString(AppIdioma & "_CodActivacao")
            LoadImagem(pic_Cancelar, "bt_cancel_" + AppIdioma + ".jpg", True, "")
        Else
            AppIdioma = "en"
            Me.label_Act.Text = "Please enter the Product Activation Code"
            LoadImagem(pic_Cancelar, "bt_cancel_en.jpg", True, "")
        End If

    End Function

End Class
