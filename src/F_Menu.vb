Imports System.Xml
Imports System.IO
Imports System.Resources
Imports System.Threading
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Imports System.Data.SqlServerCE

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports System.Text

Imports SynoVo


Public Class F_Menu : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Progress bar created in the constructor and driven only by mnu_OnLine_Click, which sets its
    ''' tick count, advances it once per stage and hides it in a Finally block.
    ''' </summary>
    Private m_Progress As SynoVo.ProgressControl
    ''' <summary>
    ''' Web service proxy used only during the online update. It is released with Abort and set to
    ''' Nothing as soon as the data set has arrived, or when the call returned nothing.
    ''' </summary>
    Private Server As KilometerPPC.wsActualizar.ActualizarFinal
    Private Value As String = "".PadRight(255, CChar(" "))
    ''' <summary>
    ''' Holds the last SQL text that mnu_OnLine_Click built or ran. ReportErro writes it to the log
    ''' when it is called with a blank message.
    ''' </summary>
    Private strStatement As String
    ''' <summary>
    ''' Gate for real closing. While False, Form_Closing cancels the close and runs mnu_Sair_Click
    ''' instead. mnu_Sair_Click sets it True, and after that pic_Fundo_Click and tmr_Final_Tick can
    ''' actually close the form.
    ''' </summary>
    Private FechaForm As Boolean = False
    Private JaMostrou As Boolean = False

    ''' <summary>
    ''' Application.Run keeps the message loop alive until this form really closes, which
    ''' Form_Closing allows only after FechaForm is True.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New F_Menu())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The progress control is created in code after InitializeComponent and placed 24 pixels
        ' from the top. It stays out of sight until mnu_OnLine_Click calls Show.
        m_Progress = New SynoVo.ProgressControl
        m_Progress.Top = 24
        Me.Controls.Add(m_Progress)

    End Sub

    ''' <summary>
    ''' Startup chain: the single-instance check, registry setup, the key file read, and then, if
    ''' M_Principal.Main succeeds, the usage-limit check, the startup advert and the splash timer.
    ''' Any failing step calls Me.Close. While FechaForm is False, a Closing event raised by those
    ''' calls is cancelled and sent to mnu_Sair_Click.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim AppName As String

        JaMostrou = False
        ShowWaitCursor(True)
        Me.Hide()

        ' The title is cleared before IsRunning is called with the name, so this form's own
        ' caption cannot match while the check looks. The title is restored once the check passes.
        Me.Text = "Kilometer"
        AppName = Me.Text
        Me.Text = ""

        If IsRunning(AppName) Then
            ShowWaitCursor(False)
            Me.Close()
            Exit Sub
        End If

        Me.Text = AppName

        If Not RegistryKeys() Then
            ShowWaitCursor(False)
            Me.Close()
            Exit Sub
        End If

        ' SerialNumValidate returns False only when reading the key file throws. It also fills
        ' gProdID and gActiveID, which the check below reads.
        If Not SerialNumValidate() Then
            Me.Close()
            Me.Dispose()
            Exit Sub
        End If

        ShowWaitCursor(True)

        'CHAMA ROTINA DE CONEXÃO COM O SQL SERVER
        If M_Principal.Main() = True Then

            Dim varBD As String
            Dim fResult As Boolean

            ' A gActiveID of "-" is the value SerialNumValidate skips validating. Only in that
            ' case does the usage-limit and registration path run; any other value goes straight
            ' to LabCont.
            If gActiveID.Equals("-") Then
                Try

                    fResult = False
                    Try
                        ' fResult starts False, so a failed read of Block shows the error and is
                        ' then treated as not blocked. When Block is already True, the date test
                        ' is skipped and the limit prompt shows at once.
                        RegKeySoftwareRenvotiaApp.QueryValue(fResult, "Block", 255)
                    Catch ex1 As Exception
                        MsgBox(CStr(Err().Number) & " - " & ex1.Message, MsgBoxStyle.Critical)
                    End Try

                    If Not (fResult) Then

                        Dim dScreen As DateTime
                        Dim varDay, varMonth, varYear As String

                        ' The stored date is first read from the separate dd, MM and yyyy values
                        ' through ConvData. If any of those reads throws, the single DataM value
                        ' parsed with CDate is used instead.
                        Try
                            RegKeySoftwareRenvotiaApp.QueryValue(varBD, "dd", 255)
                            varDay = CStr(varBD)
                            RegKeySoftwareRenvotiaApp.QueryValue(varBD, "MM", 255)
                            varMonth = CStr(varBD)
                            RegKeySoftwareRenvotiaApp.QueryValue(varBD, "yyyy", 255)
                            varYear = CStr(varBD)
                            dScreen = ConvData(varDay, varMonth, varYear)
                        Catch e1 As Exception
                            RegKeySoftwareRenvotiaApp.QueryValue(varBD, "DataM", 255)
                            dScreen = CDate(CStr(varBD))
                        End Try

                        ' Example: a stored date 40 days ago gives DateDiff 40, which is 30 or
                        ' more, so Block is written and the limit prompt follows. A date 10 days
                        ' ago, today or in the future jumps to LabCont and skips registration.
                        If dScreen < Today() Then
                            If DateDiff(DateInterval.Day, dScreen, Date.Today) >= 30 Then
                                RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", True, "Block")
                            Else
                                GoTo LabCont
                            End If
                        Else
                            GoTo LabCont
                        End If


                    End If
                    ' Answering No closes the form. Answering Yes opens the registration dialog.
                    If MsgBox(SubstituirTexto(LoadResGlobal.GetString(AppIdioma & "_UseLimite"), "Kilometer", Chr(13) & Chr(10)), MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation) = MsgBoxResult.No Then
                        Me.Close()
                        ShowWaitCursor(False)
                        Exit Sub
                    End If


                    ShowWaitCursor(True)

                    '*** Mostra form para ecrã de registo
                    Dim f_Serial As New F_SerialNum
                    f_Serial.Iniform()
                    ShowWaitCursor(False)

                    f_Serial.ShowDialog()

                    ' Startup goes on only when the registration dialog reports success through
                    ' its fResult field.
                    If Not (f_Serial.fResult) Then
                        f_Serial.Close()
                        ShowWaitCursor(False)
                        Me.Close()
                        Exit Sub
                    End If

                    f_Serial.Dispose()

                    Me.Refresh()

                Catch ex As Exception
                    MsgBox(CStr(Err().Number) & " - " & ex.Message, MsgBoxStyle.Critical)
                End Try
            End If
' Reached by the GoTo during the allowed period, after a successful registration, or directly when
' gActiveID is not "-".
LabCont:
            Dim sqlSelect As New SqlCeCommand("", RenvotiaDBCE)
            Try

                ' The connection is opened only when closed, and the Finally below closes it on
                ' every path.
                If RenvotiaDBCE.State = ConnectionState.Closed Then
                    RenvotiaDBCE.Open()
                End If

                ' pub_local = 0 selects startup adverts; mnu_Sair_Click uses 1 for exit adverts.
                ' Today is formatted as MM-dd-yyyy and compared inside the literal. The count
                ' comes first so that the reader is opened only when a row exists.
                sqlSelect.CommandText = "SELECT COUNT(1) FROM Publicidade WHERE pub_local = 0 AND pub_Inicio <= '" & Format(Today, "MM-dd-yyyy") & "' AND pub_Fim >= '" & Format(Today, "MM-dd-yyyy") & "'"

                If sqlSelect.ExecuteScalar() > 0 Then

                    Dim sqlDataReader As SqlCeDataReader
                    sqlSelect.CommandText = "SELECT pub_Imagem, pub_FileName, pub_Tempo FROM Publicidade WHERE pub_local = 0 AND pub_Inicio <= '" & Format(Today, "MM-dd-yyyy") & "' AND pub_Fim >= '" & Format(Today, "MM-dd-yyyy") & "'"
                    sqlDataReader = sqlSelect.ExecuteReader()

                    ' Only the first matching row is read, so when several adverts overlap, only
                    ' one is shown.
                    sqlDataReader.Read()

                    Dim filePath As String
                    Dim fs As FileStream
                    Dim bw As BinaryWriter
                    Dim buffer As Byte()

                    Try

                        ' Path.GetFileName keeps only the file-name part of pub_FileName, so the
                        ' blob is written inside the application folder. Bitmap can then load it
                        ' from disk, and the Finally deletes the file afterwards.
                        filePath = GetAppPath() & Path.GetFileName(sqlDataReader("pub_FileName").ToString)
                        fs = New FileStream(filePath, FileMode.OpenOrCreate, FileAccess.Write)
                        bw = New BinaryWriter(fs)

                        buffer = CType(sqlDataReader("pub_Imagem"), Byte())
                        bw.Write(buffer)
                        bw.Flush()

                        bw.Close()
                        fs.Close()

                        pic_Fundo.Image = New System.Drawing.Bitmap(filePath)
                        pic_Fundo.Invalidate()
                        Me.Show()
                        pic_Fundo.Refresh()

                        ' pub_Tempo becomes the splash duration in milliseconds. For example, 5000
                        ' keeps the advert for 5 seconds before tmrInicio_Tick switches to the
                        ' background.
                        tmrInicio.Interval = CInt(sqlDataReader("pub_Tempo"))

                    Catch exImg As Exception
                        MsgBox(CStr(Err().Number) & " - " & exImg.Message, MsgBoxStyle.Critical)
                        ' If writing or loading the advert fails, the default splash image is
                        ' shown and tmrInicio keeps its existing interval.
                        LoadImagem(Me.pic_Fundo, "Splash.jpg", True, "")
                    Finally
                        ' Closing the streams a second time here covers the path where the write
                        ' threw before the earlier Close calls. The reader is closed before the
                        ' temporary file is removed.
                        If Not bw Is Nothing Then bw.Close()
                        If Not fs Is Nothing Then fs.Close()
                        sqlDataReader.Close()
                        If File.Exists(filePath) Then
                            File.Delete(filePath)
                        End If
                    End Try

                Else

                    LoadImagem(Me.pic_Fundo, "Splash.jpg", True, "")

                End If

            Catch ex2 As Exception
                MsgBox(ex2.Message, MsgBoxStyle.Critical)
            Finally
                RenvotiaDBCE.Close()
            End Try

            ' The menu stays hidden during the splash; tmrInicio_Tick restores MainMenu.
            Me.Menu = Nothing
            Me.Show()
            tmrInicio.Enabled = True
            Me.BringToFront()

            ' Menu captions are filled in the current language only after the splash is set up.
            FormIdiomas()

        Else
            Me.Close()
        End If

        ' FechaForm stays False after load, so a user close runs the exit routine first.
        FechaForm = False
        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' One-shot: the timer disables itself first, so the splash swap happens once. It then loads
    ''' the normal background and reattaches MainMenu.
    ''' </summary>
    Private Sub tmrInicio_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrInicio.Tick

        Try
            tmrInicio.Enabled = False

            ShowWaitCursor(True)

            LoadImagem(pic_Fundo, "Fundo.jpg", True, "")

            Me.WindowState = FormWindowState.Normal
            Me.Menu = MainMenu

            ShowWaitCursor(False)

            Me.Refresh()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Until FechaForm is True, every close is turned into the exit routine. Once it is True,
    ''' closing goes ahead.
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not FechaForm Then
            e.Cancel = True
            mnu_Sair_Click(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' A tap on the picture closes the form only after the exit routine has started, so the user
    ''' can skip the exit advert but not the splash.
    ''' </summary>
    Private Sub pic_Fundo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Fundo.Click
        If FechaForm Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' mnu_Sair_Click enables this timer, and FechaForm is True by then, so this Close is not
    ''' cancelled.
    ''' </summary>
    Private Sub tmr_Final_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_Final.Tick
        Me.Close()
    End Sub

#Region "FUNCOES GLOBAIS"

    ''' <summary>
    ''' Reads two encoded lines from the key file in \Windows through EncDec with 3: the first into
    ''' gProdID, the second into gActiveID. It then marks the file hidden and system. It returns
    ''' True whenever nothing throws, including when the file does not exist.
    ''' </summary>
    Private Function SerialNumValidate() As Boolean

        Dim rValidSerial As Boolean
        Dim rValidActive As Boolean

        Try

            Const ProdKeyFileName As String = "KL"

            If File.Exists("\Windows\ce_ap" & ProdKeyFileName.ToLower() & ".dll") Then

                Dim strLine As String
                Dim fs As New FileStream("\Windows\ce_ap" & ProdKeyFileName.ToLower() & ".dll", FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
                Dim FileReg As New StreamReader(fs, System.Text.Encoding.Default)

                strLine = FileReg.ReadLine()
                ' Appending "" turns a Nothing result into an empty string, so the later
                ' comparisons on gProdID and gActiveID work on strings.
                gProdID = EncDec(strLine, 3) & ""
                strLine = FileReg.ReadLine()
                gActiveID = EncDec(strLine, 3) & ""

                FileReg.Close()
                fs.Close()

                Dim fi As New FileInfo("\Windows\ce_ap" & ProdKeyFileName.ToLower() & ".dll")
                fi.Attributes = FileAttributes.Hidden Or FileAttributes.System

                If (gProdID & "") <> "" Then
                    rValidSerial = ValidarSerialNumber(gProdID, False)
                End If

                ' A "-" activation value is not validated and counts as valid here. Form_Load uses
                ' that same value to start the usage-limit check.
                If (gActiveID & "") <> "-" Then
                    rValidActive = ValidarActiveNumber(gActiveID)
                Else
                    rValidActive = True
                End If
            End If

            Return True
        Catch
            Return False
        End Try

    End Function


#End Region

    ''' <summary>
    ''' Exit routine. It mirrors the startup advert with pub_local = 1 and Final.gif, sets tmr_Final
    ''' from pub_Tempo, then enables tmr_Final and sets FechaForm True so that the next Close
    ''' succeeds. With no advert, tmr_Final keeps its existing interval.
    ''' </summary>
    Private Sub mnu_Sair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Sair.Click
        Dim filePath As String
        Dim fs As FileStream
        Dim bw As BinaryWriter
        Dim buffer As Byte()

        ' The window is maximized and the menu removed so the exit image fills the screen.
        Me.WindowState = FormWindowState.Maximized
        Me.Menu = Nothing


        Dim sqlSelect As New SqlCeCommand("", RenvotiaDBCE)
        Dim sqlDataReader As SqlCeDataReader
        Try


            If RenvotiaDBCE.State = ConnectionState.Closed Then
                RenvotiaDBCE.Open()
            End If

            sqlSelect.CommandText = "SELECT COUNT(1) FROM Publicidade WHERE pub_local = 1 AND pub_Inicio <= '" & Format(Today, "MM-dd-yyyy") & "' AND pub_Fim >= '" & Format(Today, "MM-dd-yyyy") & "'"

            If sqlSelect.ExecuteScalar() > 0 Then

                sqlSelect.CommandText = "SELECT pub_Imagem, pub_FileName, pub_Tempo FROM Publicidade WHERE pub_local = 1 AND pub_Inicio <= '" & Format(Today, "MM-dd-yyyy") & "' AND pub_Fim >= '" & Format(Today, "MM-dd-yyyy") & "'"
                sqlDataReader = sqlSelect.ExecuteReader()

                sqlDataReader.Read()

                Try

                    filePath = GetAppPath() & Path.GetFileName(sqlDataReader("pub_FileName").ToString)
                    fs = New FileStream(filePath, FileMode.OpenOrCreate, FileAccess.Write)
                    bw = New BinaryWriter(fs)

                    buffer = CType(sqlDataReader("pub_Imagem"), Byte())
                    bw.Write(buffer)
                    bw.Flush()

                    bw.Close()
                    fs.Close()

                    Me.pic_Fundo.Image = New System.Drawing.Bitmap(filePath)
                    Me.pic_Fundo.Invalidate()

                    ' Like the splash, pub_Tempo is in milliseconds; here it sets how long the
                    ' exit advert stays before tmr_Final closes the form.
                    Me.tmr_Final.Interval = CInt(sqlDataReader("pub_Tempo"))

                Catch exImg As Exception
                    MsgBox(CStr(Err().Number) & " - " & exImg.Message, MsgBoxStyle.Critical)
                    LoadImagem(Me.pic_Fundo, "Final.gif", True, "")
                Finally
                    If Not bw Is Nothing Then bw.Close()
                    If Not fs Is Nothing Then fs.Close()
                    sqlDataReader.Close()
                    If File.Exists(filePath) Then
                        File.Delete(filePath)
                    End If
                End Try

            Else

                LoadImagem(Me.pic_Fundo, "Final.gif", True, "")

            End If


        Catch ex2 As Exception
            MsgBox(ex2.Message, MsgBoxStyle.Critical)
        Finally
            RenvotiaDBCE.Close()
        End Try

        Me.Refresh()
        tmr_Final.Enabled = True
        ' Set last, after the exit image and timer are ready, so that Form_Closing,
        ' pic_Fundo_Click and tmr_Final_Tick then allow the real close.
        FechaForm = True
    End Sub

    Private Sub mnu_Registo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Registo.Click
        Dim f_Registo As F_Registo

        ShowWaitCursor(True)
        f_Registo = New F_Registo
        ShowWaitCursor(False)

        f_Registo.ShowDialog()
    End Sub

    Private Sub mnu_Ajuda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Ajuda.Click

        Try

            ' The help file is chosen by language: with AppIdioma holding X, the path is the
            ' application folder plus Help_X.htm.
            OpenNETCF.WinAPI.Core.ShellExecute(GetAppPath() & "Help_" & AppIdioma & ".htm", "")

        Catch ex As Exception
            MsgBox(CStr(Err().Number) & " - " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub mnu_Sincroniz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Sincroniz.Click
        Dim f_Sincroniz As F_Sincronizacao

        ShowWaitCursor(True)
        f_Sincroniz = New F_Sincronizacao
        ShowWaitCursor(False)

        f_Sincroniz.ShowDialog()
    End Sub

    ''' <summary>
    ''' Menu captions are reapplied only when the language dialog reports a change through
    ''' ChangeForm.
    ''' </summary>
    Private Sub mnu_Idioma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Idioma.Click
        Dim form_Idiomas As F_Idiomas


        ShowWaitCursor(True)
        form_Idiomas = New F_Idiomas

        ShowWaitCursor(False)

        form_Idiomas.ShowDialog()

        If form_Idiomas.ChangeForm Then
            FormIdiomas()
        End If

    End Sub

    ''' <summary>
    ''' The same gate is used by Desloc, Revisoes and Estatisticas: at least one vehicle with del =
    ''' 0 must exist, otherwise the _BOF_EOF message shows and nothing opens. The form opens
    ''' non-modally only when its Iniform returns True.
    ''' </summary>
    Private Sub mnu_Abastec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Abastec.Click

        Dim f_Abastec As F_Abastec
        Dim sqlSelect As SqlCeCommand

        PlayWave(1)

        ShowWaitCursor(True)
        sqlSelect = New SqlCeCommand("SELECT count(1) FROM Veiculos WHERE del=0", RenvotiaDBCE)

        If RenvotiaDBCE.State = ConnectionState.Closed Then
            RenvotiaDBCE.Open()
        End If
        ' The wait cursor is cleared and the connection closed before returning, because the
        ' normal path does both later.
        If sqlSelect.ExecuteScalar() = 0 Then
            ShowWaitCursor(False)
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_BOF_EOF"), MsgBoxStyle.Exclamation)
            RenvotiaDBCE.Close()
            Exit Sub
        End If
        RenvotiaDBCE.Close()

        f_Abastec = New F_Abastec

        If f_Abastec.Iniform Then
            f_Abastec.Show()
        End If

        ShowWaitCursor(False)
    End Sub

    Private Sub mnu_Desloc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Desloc.Click

        Dim f_Desloc As F_Desloc
        Dim sqlSelect As SqlCeCommand

        PlayWave(1)

        ShowWaitCursor(True)
        sqlSelect = New SqlCeCommand("SELECT count(1) FROM Veiculos WHERE del=0", RenvotiaDBCE)

        If RenvotiaDBCE.State = ConnectionState.Closed Then
            RenvotiaDBCE.Open()
        End If
        If sqlSelect.ExecuteScalar() = 0 Then
            ShowWaitCursor(False)
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_BOF_EOF"), MsgBoxStyle.Exclamation)
            RenvotiaDBCE.Close()
            Exit Sub
        End If
        RenvotiaDBCE.Close()

        f_Desloc = New F_Desloc

        If f_Desloc.Iniform Then
            f_Desloc.Show()
        End If

        ShowWaitCursor(False)
    End Sub

    Private Sub mnu_Revisoes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Revisoes.Click
        Dim f_Revisoes As F_Revisoes
        Dim sqlSelect As SqlCeCommand

        PlayWave(1)

        ShowWaitCursor(True)
        sqlSelect = New SqlCeCommand("SELECT count(1) FROM Veiculos WHERE del=0", RenvotiaDBCE)

        If RenvotiaDBCE.State = ConnectionState.Closed Then
            RenvotiaDBCE.Open()
        End If
        If sqlSelect.ExecuteScalar() = 0 Then
            ShowWaitCursor(False)
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_BOF_EOF"), MsgBoxStyle.Exclamation)
            RenvotiaDBCE.Close()
            Exit Sub
        End If

        RenvotiaDBCE.Close()

        f_Revisoes = New F_Revisoes

        If f_Revisoes.Iniform Then
            f_Revisoes.Show()
        End If
        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Unlike the data-entry forms, the vehicle form opens without checking for existing vehicles.
    ''' </summary>
    Private Sub mnu_Veiculos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Veiculos.Click
        Dim f_Veiculos As F_Veiculos

        PlayWave(1)

        ShowWaitCursor(True)

        f_Veiculos = New F_Veiculos
        f_Veiculos.Show()

        ShowWaitCursor(False)

    End Sub

    Private Sub mnu_Config_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Config.Click
        Dim f_Configuracao As F_Config

        PlayWave(1)

        ShowWaitCursor(True)

        f_Configuracao = New F_Config
        f_Configuracao.Show()

        ShowWaitCursor(False)

    End Sub

    Private Sub mnu_Estatisticas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Estatisticas.Click

        Dim f_Estatis As F_Estatistica
        Dim sqlSelect As SqlCeCommand

        PlayWave(1)

        ShowWaitCursor(True)
        sqlSelect = New SqlCeCommand("SELECT count(1) FROM Veiculos WHERE del=0", RenvotiaDBCE)

        If RenvotiaDBCE.State = ConnectionState.Closed Then
            RenvotiaDBCE.Open()
        End If
        If sqlSelect.ExecuteScalar() = 0 Then
            ShowWaitCursor(False)
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_BOF_EOF"), MsgBoxStyle.Exclamation)
            RenvotiaDBCE.Close()
            Exit Sub
        End If
        RenvotiaDBCE.Close()

        f_Estatis = New F_Estatistica
        If f_Estatis.Iniform() Then
            f_Estatis.Show()
        End If

        ShowWaitCursor(False)

    End Sub

    Private Sub mnu_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Export.Click
        Dim f_Export As F_Export

        PlayWave(1)

        ShowWaitCursor(True)

        f_Export = New F_Export
        If f_Export.IniForm() Then
            f_Export.Show()
        End If

        ShowWaitCursor(False)

    End Sub

    ''' <summary>
    ''' Deletes the log first, so the file only ever holds the latest error. It writes three lines:
    ''' date and time, the type, then Mensagem, or strStatement when Mensagem is blank or
    ''' whitespace.
    ''' </summary>
    Private Sub ReportErro(ByVal strTipo As String, Optional ByVal Mensagem As String = "")
        Dim fs As FileStream
        Dim sw As StreamWriter

        Try

            If System.IO.File.Exists(GetAppPath() & "KLOnLine_Log.txt") Then
                System.IO.File.Delete(GetAppPath() & "KLOnLine_Log.txt")
            End If

            fs = New FileStream(GetAppPath() & "KLOnLine_Log.txt", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write)
            sw = New StreamWriter(fs, System.Text.Encoding.Default)

            sw.WriteLine(Date.Today.ToShortDateString & " - " & TimeOfDay.ToShortTimeString)
            sw.WriteLine(strTipo)
            If Mensagem.Trim <> "" Then
                sw.WriteLine(Mensagem)
            Else
                sw.WriteLine(strStatement)
            End If

            sw.Close()
            fs.Close()

        Catch e As Exception
            MsgBox(CStr(Err().Number) & " - " & e.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    'SINCRONIZAÇÃO ON-LINE
    Private Sub mnu_OnLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OnLine.Click

        ' Online update: the user confirms, the last advert number is sent to the web service, and
        ' the returned tables are merged into the local database inside one transaction. sinc
        ' records the stage: 0 before connecting, 1 during the web call and 2 once data arrived.
        ' Failures before stage 2 are logged with ReportErro; later ones roll back the
        ' transaction.
        Dim sdap As SqlCeDataAdapter
        Dim cb As SqlCeCommandBuilder

        Dim dsTables, dsTablesLocal As DataSet
        Dim sinc As Short
        Dim sqlcmCE As SqlCeCommand

        Dim trans As SqlCeTransaction

        Dim darray As Integer()

        Dim row As DataRow

        Dim sqlcm As SqlCeCommand

        Dim tables(,) As String

        PlayWave(1)

        If MsgBox(LoadResGeral.GetString(AppIdioma & "_Actualizar"), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
            Exit Sub
        End If

        sqlcmCE = New SqlCeCommand("")
        sdap = New SqlCeDataAdapter(sqlcmCE)

        Try

            Try
                If RenvotiaDBCE.State = ConnectionState.Closed Then
                    RenvotiaDBCE.Open()
                End If
            Catch
                MsgBox(CStr(Err().Number) & " - " & Err().Description, MsgBoxStyle.Exclamation)
            End Try

            ShowWaitCursor(True)

            sinc = 0
            ReDim darray(0)

            sqlcm = New SqlCeCommand("SELECT act_LastPub FROM Actualizacoes", RenvotiaDBCE)
            ' With no Actualizacoes row, ExecuteScalar returns Nothing and darray(0) stays 0.
            If Not IsNothing(sqlcm.ExecuteScalar()) Then
                darray(0) = CInt(sqlcm.ExecuteScalar())
            End If
            sqlcm.Dispose()

            ' darray has one element, so the progress bar gets 1 + 5 = 6 ticks.
            m_Progress.Ticks = darray.GetLength(0) + 5
            Me.Refresh()
            m_Progress.Show()

            sinc = 1
            m_Progress.NextPosition(LoadResGeral.GetString(AppIdioma & "_Connect"))

            Server = New KilometerPPC.wsActualizar.ActualizarFinal
            ' Timeout is in milliseconds, so the web call gives up after 10 seconds with a
            ' WebException of status Timeout.
            Server.Timeout = 10000
            dsTables = Server.FillDataSetFinal(darray, True)

            ' A Nothing data set ends the update with _ErroUpdate. The outer Finally still
            ' restores the cursor and hides the progress bar.
            If IsNothing(dsTables) Then
                Server.Abort()
                Server = Nothing
                MsgBox(LoadResGeral.GetString(AppIdioma & "_ErroUpdate"), MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' Clone copies only the schema. dsTablesLocal then receives local rows through Fill,
            ' while dsTables keeps the server rows, and both share column ordinals.
            dsTablesLocal = dsTables.Clone
            Server.Abort()
            Server = Nothing

            sinc = 2

            ShowWaitCursor(False)
            m_Progress.NextPosition(LoadResGeral.GetString(AppIdioma & "_ConnectOk"))

            Me.Refresh()
            trans = RenvotiaDBCE.BeginTransaction
            m_Progress.NextPosition(LoadResGeral.GetString(AppIdioma & "_Updating"))

            'ARRAY COM TODAS AS TABELAS DA BASE DE DADOS
            ReDim tables(1, 2)

            tables(0, 0) = "Publicidade"
            tables(0, 1) = "pub_Cod, pub_Numero, pub_Local, pub_Inicio, pub_Fim, pub_Imagem, pub_Tempo, pub_FileName"
            tables(0, 2) = "pub_Cod"

            tables(1, 0) = "Actualizacoes"
            tables(1, 1) = "act_Cod, act_Data, act_LastPub"
            tables(1, 2) = "act_Cod"

            sqlcmCE.Connection = RenvotiaDBCE
            sqlcmCE.Transaction = trans

            sdap.SelectCommand.Connection = RenvotiaDBCE
            sdap.SelectCommand.Transaction = trans

            m_Progress.NextPosition(LoadResGeral.GetString(AppIdioma & "_Updating"))
            Me.Refresh()

            Dim fRemove As Boolean

            fRemove = False

            For i As Integer = 0 To dsTables.Tables.Count - 1

                sqlcmCE.CommandText = "SELECT " & tables(i, 1) & " FROM " & tables(i, 0)
                sdap.SelectCommand = sqlcmCE
                cb = New SqlCeCommandBuilder(sdap)

                sdap.InsertCommand = cb.GetInsertCommand()
                sdap.DeleteCommand = cb.GetDeleteCommand()
                ' Adds the key column to the generated INSERT. For text of the form INSERT INTO T
                ' (a, b) VALUES (?, ?), the first step gives INSERT INTO T (a, b,pub_Cod) VALUES
                ' (?, ?), and the next step makes it VALUES (?,?, ?). Both steps rely on the first
                ' ")" and the first "?" being the ones in those lists.
                strStatement = Mid(sdap.InsertCommand.CommandText, InStr(sdap.InsertCommand.CommandText, ")"))
                sdap.InsertCommand.CommandText = Mid(sdap.InsertCommand.CommandText, 1, InStr(sdap.InsertCommand.CommandText, ")") - 1)
                sdap.InsertCommand.CommandText &= ("," & tables(i, 2) & strStatement)
                strStatement = Mid(sdap.InsertCommand.CommandText, InStr(sdap.InsertCommand.CommandText, "?"))
                sdap.InsertCommand.CommandText = Mid(sdap.InsertCommand.CommandText, 1, InStr(sdap.InsertCommand.CommandText, "?") - 1)
                sdap.InsertCommand.CommandText &= ("?," & strStatement)
                strStatement = sdap.InsertCommand.CommandText
                ' The parameter for the added key is a UniqueIdentifier of size 38 and takes its
                ' value from the key column of each row.
                sdap.InsertCommand.Parameters.Add("@" & tables(i, 2), SqlDbType.UniqueIdentifier, 38, tables(i, 2))

                If tables(i, 0) = "Publicidade" Then
                    ' Inside the transaction, expired adverts are deleted and all Actualizacoes
                    ' rows cleared before Fill. The local copy then holds only what remains, and
                    ' the server's Actualizacoes row becomes the only one.
                    sqlcmCE.CommandText = "DELETE FROM Publicidade WHERE pub_Fim < '" & Format(Today, "MM-dd-yyyy") & "'"
                    strStatement = sqlcmCE.CommandText
                    sqlcmCE.ExecuteNonQuery()
                ElseIf tables(i, 0) = "Actualizacoes" Then
                    sqlcmCE.CommandText = "DELETE FROM Actualizacoes"
                    strStatement = sqlcmCE.CommandText
                    sqlcmCE.ExecuteNonQuery()
                End If


                sdap.Fill(dsTablesLocal, tables(i, 0))
                ' The primary key is set on the local table so that Rows.Find can match server
                ' rows by key.
                dsTablesLocal.Tables.Item(i).PrimaryKey = New DataColumn() {dsTablesLocal.Tables.Item(i).Columns.Item(tables(i, 2))}

                For j As Integer = 0 To dsTables.Tables.Item(i).Rows.Count - 1

                    If i < 7 Then
                        row = Nothing
                        ' A key match with del not True keeps the local row and skips the server
                        ' row. A match flagged del is replaced by the server values, with ins, upd
                        ' and del reset to 0.
                        row = dsTablesLocal.Tables.Item(i).Rows.Find(dsTables.Tables.Item(i).Rows(j).Item(tables(i, 2)))
                        If Not (IsNothing(row)) Then
                            If row.Item("del") <> True Then
                                GoTo ProximoRegisto
                            Else
                                If Not fRemove Then
                                    MsgBox(LoadResGeral.GetString(AppIdioma & "_Warning1"), MsgBoxStyle.Exclamation)
                                    ' The warnings are shown once per update because fRemove is
                                    ' set after the first confirmation. No is the default button;
                                    ' choosing it rolls back everything done so far and leaves.
                                    If MsgBox(LoadResGeral.GetString(AppIdioma & "_Warning2"), MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2) = MsgBoxResult.No Then
                                        '*** Efectua rollback à transacção
                                        trans.Rollback()
                                        Exit Sub
                                    End If
                                    fRemove = True
                                End If
                                row.Delete()
                                ' The deletion is pushed at once, so the replacement row with the
                                ' same key is inserted only after the old row is gone.
                                sdap.Update(dsTablesLocal, tables(i, 0))

                                row = dsTablesLocal.Tables.Item(i).NewRow

                                row.BeginEdit()

                                For numItem As Integer = 0 To dsTables.Tables.Item(i).Columns.Count - 1
                                    row(numItem) = dsTables.Tables.Item(i).Rows(j).Item(numItem)
                                Next

                                row.Item("ins") = 0
                                row.Item("upd") = 0
                                row.Item("del") = 0

                                row.EndEdit()
                                dsTablesLocal.Tables.Item(i).Rows.Add(row)
                            End If
                            GoTo ProximoRegisto
                        End If
                    End If


                    row = dsTablesLocal.Tables.Item(i).NewRow
                    row.BeginEdit()
                    ' Values are copied by ordinal, which works because dsTablesLocal was cloned
                    ' from dsTables.
                    For numItem As Integer = 0 To dsTables.Tables.Item(i).Columns.Count - 1
                        row(numItem) = dsTables.Tables.Item(i).Rows(j).Item(numItem)
                    Next
                    row.EndEdit()
                    dsTablesLocal.Tables.Item(i).Rows.Add(row)
ProximoRegisto:
                Next

                ' Each table is written back after its merge. New rows go through the rewritten
                ' INSERT that includes the key column.
                sdap.Update(dsTablesLocal, tables(i, 0))

                m_Progress.NextPosition(LoadResGeral.GetString(AppIdioma & "_Updating"))
            Next

            ' Commit happens only after every table is merged. Any exception earlier falls into a
            ' catch that rolls back once sinc is 2.
            trans.Commit()

            RenvotiaDBCE.Close()
            m_Progress.NextPosition(LoadResGeral.GetString(AppIdioma & "_Actualizado"))

            MsgBox(LoadResGeral.GetString(AppIdioma & "_Actualizado"), MsgBoxStyle.Information)

        Catch we As System.Net.WebException
            Dim MensErro As String

            ' Known failure statuses map to language messages. For any other status, an Err.Number
            ' of 5 also counts as a connection failure; otherwise the exception text is shown.
            Select Case we.Status
                Case Net.WebExceptionStatus.ConnectFailure
                    MensErro = LoadResGeral.GetString(AppIdioma & "_ConnectFailed")
                Case Net.WebExceptionStatus.ReceiveFailure
                    MensErro = LoadResGeral.GetString(AppIdioma & "_RecFailed")
                Case Net.WebExceptionStatus.SendFailure
                    MensErro = LoadResGeral.GetString(AppIdioma & "_SendFailed")
                Case Net.WebExceptionStatus.Timeout
                    MensErro = LoadResGeral.GetString(AppIdioma & "_TimeOut")
                Case Else
                    If Err.Number = 5 Then
                        MensErro = LoadResGeral.GetString(AppIdioma & "_ConnectFailed")
                    Else
                        MensErro = we.Message
                    End If
            End Select

            MsgBox(CStr(Err().Number) & " - " & MensErro & vbCrLf & vbCrLf & "WebException", MsgBoxStyle.Critical)
            ' Failures before the data set arrived are written to the log. Later ones roll back,
            ' but only while the transaction is still bound to a connection, and errors from the
            ' rollback itself are ignored.
            If sinc < 2 Then
                ReportErro("Exception", MensErro)
            Else
                Try
                    If Not (IsNothing(trans.Connection)) Then
                        trans.Rollback()
                    End If
                Catch
                End Try
            End If

        Catch e2 As SqlCeException
            MsgBox(CStr(Err().Number) & "-" & e2.Message, MsgBoxStyle.Critical)
            If sinc < 2 Then
                ReportErro("Exception", e2.Message)
            Else
                Try
                    If Not (IsNothing(trans.Connection)) Then
                        trans.Rollback()
                    End If
                Catch
                End Try
            End If

        Catch e1 As SoapException
            MsgBox(CStr(Err().Number) & "-" & e1.Message, MsgBoxStyle.Critical)
            If sinc < 2 Then
                ReportErro("Exception", e1.Message)
            Else
                Try
                    If Not (IsNothing(trans.Connection)) Then
                        trans.Rollback()
                    End If
                Catch
                End Try
            End If

        Catch e4 As Xml.Schema.XmlSchemaException
            MsgBox(CStr(Err().Number) & "-" & e4.Message, MsgBoxStyle.Critical)
            If sinc < 2 Then
                ReportErro("Exception", e4.Message)
            Else
                Try
                    If Not (IsNothing(trans.Connection)) Then
                        trans.Rollback()
                    End If
                Catch
                End Try
            End If

        Catch ecom As Exception
            MsgBox(CStr(Err().Number) & "-" & ecom.Message, MsgBoxStyle.Critical)
            If sinc < 2 Then
                ReportErro("Exception", ecom.Message)
            Else
                Try
                    If Not (IsNothing(trans.Connection)) Then
                        trans.Rollback()
                    End If
                Catch
                End Try
            End If

        Finally

            ' Runs on every path, including the early exits, so the wait cursor and the progress
            ' bar never stay on screen.
            ShowWaitCursor(False)
            m_Progress.Close()
            m_Progress.Hide()

        End Try

    End Sub

    ''' <summary>
    ''' Each caption is looked up as AppIdioma &amp; "_" plus a suffix; for example, X_Menu when
    ''' AppIdioma is X. If one lookup throws, the captions after it keep their previous text.
    ''' </summary>
    Public Sub FormIdiomas()

        Try

            mnu_Menu.Text = LoadResGeral.GetString(AppIdioma & "_Menu")
            mnu_Sair.Text = LoadResGeral.GetString(AppIdioma & "_Sair")
            mnu_Utils.Text = LoadResGeral.GetString(AppIdioma & "_Utils")
            mnu_OnLine.Text = LoadResGeral.GetString(AppIdioma & "_OnLine")
            mnu_Sincroniz.Text = LoadResGeral.GetString(AppIdioma & "_Sincron")
            mnu_Idioma.Text = LoadResGeral.GetString(AppIdioma & "_Idioma")
            mnu_Registo.Text = LoadResGeral.GetString(AppIdioma & "_Registo")
            mnu_Ajuda.Text = LoadResGeral.GetString(AppIdioma & "_Ajuda")

            mnu_Abastec.Text = LoadResGeral.GetString(AppIdioma & "_Abastec")
            mnu_Desloc.Text = LoadResGeral.GetString(AppIdioma & "_Deslocacoes")
            mnu_Revisoes.Text = LoadResGeral.GetString(AppIdioma & "_Revisoes")
            mnu_Veiculos.Text = LoadResGeral.GetString(AppIdioma & "_Veiculos")
            mnu_Div.Text = LoadResGeral.GetString(AppIdioma & "_Diversos")
            mnu_Config.Text = LoadResGeral.GetString(AppIdioma & "_Configuracoes")
            mnu_Estatisticas.Text = LoadResGeral.GetString(AppIdioma & "_Estatisticas")
            mnu_Export.Text = LoadResGeral.GetString(AppIdioma & "_Export")

        Catch ex As Exception
            MsgBox(Err().Description)
        End Try

    End Sub

End Class
