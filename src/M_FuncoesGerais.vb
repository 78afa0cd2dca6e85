' Shared helpers for a Windows CE app. RegistryKeys opens or creates the app's registry keys,
' fills in missing settings, and reads the device owner and company; the five public RegKey fields
' it opens are then used by CalcularID and ValidarActiveNumber, so it must run first. PocketPCID
' turns a device identifier into a "######-####" code; ValidarSerialNumber and ValidarActiveNumber
' check licence codes against it and store them, encoded with EncDec(-3), in a hidden file and in
' the registry. The Carregar* routines fill combo and list boxes from SQL CE tables, each opening
' and closing its own connection, and the FindComboItem* routines select entries in those boxes.
' The rest are text, number and date helpers plus coredll calls for the cursor, sound and window
' focus.
Imports System
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices

Module M_FuncoesGerais

    ' Pocket PC ID
    Private PPC As String = "".PadRight(255, Chr(32))
    ' MouseCursor - WaitCursor
    Private hourGlassCursorID As Int32 = 32514
    ' Alturas da scrollbar com e sem SIP
    Private Const SB_HEIGHT_SIP As Integer = 188
    Private Const SB_HEIGHT_NOSIP As Integer = 268

    ' Bloco de Declarações 

    ' Estas duas, permitem que a aplicação altere o ponteiro do rato
    ' para parecer que está ocupado, em processamento interno normalmente
    ' Com isto o utilizador fica a saber que tem que aguardar.
    Declare Function LoadCursor Lib "coredll.dll" Alias "LoadCursor" (ByVal zeroValue As Int32, ByVal cursorID As Int32) As Int32
    Declare Function SetCursor Lib "coredll.dll" (ByVal cursorHandle As Int32) As Int32

    ' Esta é para verificar se já está a instancia aberta
    Private Declare Function FindWindow Lib "coredll.dll" (ByVal className() As Char, ByVal WindowsName() As Char) As Integer
    Private Declare Function SetForegroundWindow Lib "coredll.dll" (ByVal hwnd As Integer) As Boolean

    Public Declare Function LocalFree Lib "CoreDll.dll" (ByVal hMem As IntPtr) As IntPtr
    Public Declare Function LocalAlloc Lib "CoreDll.dll" (ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr

    ' Tocar Wavs
    ' Constants that tell PlaySound how to interpret the sound argument
    Public Const SND_ASYNC As Int32 = &H1               ' play asynchronously 
    Public Const SND_MEMORY As Int32 = &H4              ' lpszSoundName points to a memory file 
    ' The PlaySound function is declared as taking three arguments
    Public Declare Function PlaySound Lib "coredll.dll" Alias "PlaySound" (ByVal szSound As Byte(), ByVal hMod As IntPtr, ByVal playSoundFlags As Int32) As Int32
    ' The sound being played asynchronously, pinned until the next one stops and replaces it
    Private SomPreso As GCHandle

    ' Criar chave de Registry
    Public RegKeySoftware As New OpenNETCF.WinAPI.Registry.RegKey, RegKeySoftwareRenvotia As New OpenNETCF.WinAPI.Registry.RegKey, RegKeySoftwareRenvotiaApp As New OpenNETCF.WinAPI.Registry.RegKey, RegKeyCtrPanel As New OpenNETCF.WinAPI.Registry.RegKey, RegKeyCtrPanelOwner As New OpenNETCF.WinAPI.Registry.RegKey
    ''' <summary>
    ''' Opens HKLM\Software\Renvotia and its "KL v2.1" subkey, creating either if the open fails.
    ''' When the subkey opens, it rewrites the path, start date and version values and writes
    ''' defaults only for values whose QueryValue throws, so existing settings survive. Finally it
    ''' reads owner and company from HKCU\ControlPanel\Owner. Values are written through the parent
    ''' key with "KL v2.1" as the subkey name. Returns False only when the outer Try catches an
    ''' error.
    ''' </summary>
    Function RegistryKeys() As Boolean
        Dim lResult As Int32, lResult1 As Int32, lResult2 As Int32
        Dim gWinGUID As Guid
        Dim strValor As String
        Dim BinData() As Byte, i As Int64

        ' Only the error paths below call ShowWaitCursor(False).
        ShowWaitCursor(True)

        Try 'Registry Error handling
            'Create the key 
            lResult1 = RegKeySoftware.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software")
            ' Open returns 0 on success; any other result is taken to mean the key does not exist
            ' yet.
            lResult = RegKeySoftwareRenvotia.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Renvotia")

            If lResult <> 0 Then
                ' Creates "Renvotia" under the already opened Software key, then reopens it so the
                ' field holds a valid handle.
                RegKeySoftware.Create(RegKeySoftware, "Renvotia", "", OpenNETCF.WinAPI.Core.KeyDisposition.NewOrExisting)
                lResult = RegKeySoftwareRenvotia.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Renvotia")
            End If

            lResult2 = RegKeySoftwareRenvotiaApp.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Renvotia\KL v2.1")
            If lResult2 <> 0 Then
                ' Second level of the same pattern: "KL v2.1" is created under the Renvotia key
                ' and then opened into RegKeySoftwareRenvotiaApp.
                RegKeySoftware.Create(RegKeySoftwareRenvotia, "KL v2.1", "", OpenNETCF.WinAPI.Core.KeyDisposition.NewOrExisting)
                lResult2 = RegKeySoftwareRenvotiaApp.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_LOCAL_MACHINE, "Software\Renvotia\KL v2.1")
            End If
            
            ' Se as chaves de registry não exisitirem, então deverá haver uma nova instalação
            If lResult2 = 0 Then
                ' Reparar Registros para actualizações do período experimental
                Try
                    ' Iniciar Chaves de Registry
                    RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", GetAppPath, "CaminhoApp")
                    ' These three values are overwritten on every run, unlike the values below,
                    ' which are only written when missing.
                    RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Today.ToShortDateString, "DataExec") ' Data do início da instalação (principal)
                    RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", "2.1", "VersaoApp") ' Versão correcta do registo para a versão actualizada

                    Try
                        ' A missing value makes QueryValue throw, and the Catch then stores a new
                        ' random GUID from PocketGuid.NewGuid.
                        RegKeySoftwareRenvotiaApp.QueryValue(gWinGUID.ToString, "PPC_ID", 255)
                    Catch E4 As Exception
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", PocketGuid.NewGuid.ToString, "PPC_ID")
                        RegKeySoftwareRenvotiaApp.QueryValue(gWinGUID.ToString, "PPC_ID", 255)
                    End Try

                    PocketID = gWinGUID

                    Try
                        ' "dd" stands for the whole group: only when it is missing are the day,
                        ' month, year and the Block flag written together.
                        RegKeySoftwareRenvotiaApp.QueryValue(strValor, "dd", 255)
                    Catch E11 As Exception
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Today.Day, "dd")
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Today.Month, "MM")
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", Today.Year, "yyyy")
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", False, "Block")
                    End Try

                    Try
                        RegKeySoftwareRenvotiaApp.QueryValue(strValor, "ProdID", 255)
                    Catch E6 As Exception
                        ' ProdID and ActiveID are stored encoded with EncDec and shift -3, the
                        ' same encoding used by the licence file writers.
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", EncDec(gProdID, CShort(-3)), "ProdID")
                    End Try

                    Try
                        RegKeySoftwareRenvotiaApp.QueryValue(strValor, "ActiveID", 255)
                    Catch E7 As Exception
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", EncDec(gActiveID, CShort(-3)), "ActiveID")
                    End Try

                    Try
                        RegKeySoftwareRenvotiaApp.QueryValue(strValor, "PicPath", 255)
                    Catch E8 As Exception
                        ' The default background image path is the app folder, with its trailing
                        ' separator from GetAppPath, followed by the file name.
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", GetAppPath() & "ImgFundo.jpg", "PicPath")
                    End Try

                    Try
                        RegKeySoftwareRenvotiaApp.QueryValue(strValor, "PocketPC", 255)
                    Catch E10 As Exception
                        ' The device code stored here is computed by PocketPCID; CalcularID reads
                        ' it back later.
                        RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", PocketPCID, "PocketPC")
                    End Try

                Catch Ex As Exception
                    ' Capturar erro 
                    MsgBox(Err.Number & " - " & Ex.Message, MsgBoxStyle.Critical)
                    ' This inner failure shows a message but does not end the function; execution
                    ' continues with the owner lookup.
                    ShowWaitCursor(False)
                    RegistryKeys = False
                End Try

            End If

            ' The Owner value is binary UTF-16 text in fixed-width fields, read two bytes per
            ' character with BitConverter.ToChar.
            lResult = RegKeyCtrPanelOwner.Open(OpenNETCF.WinAPI.Registry.RegKey._HKEY_CURRENT_USER, "ControlPanel\Owner")
            If lResult = 0 Then
                Try
                    RegKeyCtrPanelOwner.QueryValue(BinData, "Owner", 255)
                    Owner_Info = ""
                    ' i runs 0, 2, ..., 68, giving 35 characters of owner name; the company field
                    ' starts at byte 72 and is also 35 characters long.
                    For i = 0 To 69 Step 2
                        Owner_Info = Owner_Info & System.BitConverter.ToChar(BinData, i)
                    Next i

                    Owner_Empresa = ""
                    For i = 72 To 141 Step 2
                        Owner_Empresa = Owner_Empresa & System.BitConverter.ToChar(BinData, i)
                    Next i

                Catch E As Exception
                    MsgBox(Err.Number & " - " & E.Message, MsgBoxStyle.Critical)
                End Try
            End If

            ' FINALMENTE!
            Return True
        Catch e As Exception
            MsgBox(Err.Number & " - " & e.Message, MsgBoxStyle.Critical)
            ShowWaitCursor(False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored device code from the "PocketPC" registry value. If the read throws, it
    ''' stores a fresh PocketPCID result and returns Nothing for this call; a later call reads the
    ''' stored value. ValidarActiveNumber splits the result, so a Nothing result makes that check
    ''' fail.
    ''' </summary>
    Public Function CalcularID() As String
        Dim RetVal As String
        Try
            ' QueryValue fills the padded PPC buffer, and GetRealString keeps the text before the
            ' first null character.
            RegKeySoftwareRenvotiaApp.QueryValue(PPC, "PocketPC", 255)
            RetVal = GetRealString(PPC)
        Catch Er0 As Exception
            Try
                ' Errors from this write are ignored.
                RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", PocketPCID, "PocketPC")
            Catch Er1 As Exception
            End Try
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Builds a "######-####" code from the PocketPC_ID text. Each dash-separated group except the
    ''' last is reduced to the sum of its hex digit values, and the sums are concatenated as decimal
    ''' text. Example "1A-2B-FF": 1+10=11 and 2+11=13 give "1113", padding appends "0123456" to give
    ''' "11130123456", and the result is "111301-2345".
    ''' </summary>
    Function PocketPCID() As String
        Dim PPC As New PocketPC_ID
        Dim RetVal As String = ""
        Dim PPC_ID As String = PPC.Tostring
        Try
            Dim x As String = "", i As Integer = 0, s As Integer = 0, r As Long = 0, t As Long = 0
            ' A text with no dash yields a single group; the loop then indexes past it and the
            ' Catch fallback is used.
            Dim values() As String = System.Text.RegularExpressions.Regex.Split(PPC_ID, "-")
            Dim d As Short, f As Short
            Do
                ' Letters are read through the "&H" prefix, so A–F count as 10–15; digits are
                ' converted directly.
                If Char.IsLetter(values(i).Chars(s)) Then
                    t = CLng(Val("&H" & values(i).Substring(s, 1)))
                Else
                    t = CLng(Int(values(i).Substring(s, 1)))
                End If
                r = r + t
                s = s + 1
                ' At the end of a group its sum is appended to x and the counters restart for the
                ' next group.
                If s >= values(i).Length Then
                    s = 0
                    i = i + 1
                    x = x & r
                    r = 0
                End If
            Loop While (i <> values.GetUpperBound(0))
            ' Appends the digits 0 to d, one more than the shortfall, so x reaches at least 11
            ' characters and the two Substring calls below are in range.
            If x.Length < 10 Then
                d = 10 - x.Length
                For f = 0 To d
                    x = x & (f.ToString)
                Next
            End If
            RetVal = x.Substring(0, 6) & "-" & x.Substring(6, 4)
        Catch E As Exception
            ' Fallback code: a random number from 111111 upward gives the six-digit first group,
            ' and the second group is the fixed text "8135".
            Randomize()
            Dim Dd As Single = CInt(Rnd() * (999999 - 111111 - 1)) + 111111
            Dim Id As String = Dd.ToString
            RetVal = Id.Substring(0, 6) & "-" & "8135"
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the file size in bytes.
    ''' </summary>
    Function TamanhoFicheiro(ByVal strFicheiro As String) As Long

        ' Any error, such as a missing file, is skipped and the function ends returning 0.
        On Error Resume Next

        Dim fi As New FileInfo(strFicheiro)
        Return fi.Length

    End Function

    '*********************************************************************************************************************
    'Abre a imagem passada como parametro no Picturebox
    'Procedencia: File Path
    'Formato: .JPG, .GIF, .BMP
    'Parametros: PictureObj, Objecto Picturebox a onde a imagem será carregada
    '            PicNome, Nome da imagem para carregar
    'Sintaxe:      If LoadImagem(Picture_PicImagem, "Boxes.jpg")=True Then
    '              End If
    '*********************************************************************************************************************
    Function LoadImagem(ByVal PictureObj As PictureBox, ByVal PicNome As String, Optional ByVal bEmbedded As Boolean = False, Optional ByVal Path As String = "") As Boolean

        ' Loads from an embedded resource when bEmbedded is set, else from Path when it is
        ' non-blank, else from the app folder plus PicNome. A missing file or folder clears the
        ' picture and returns False without a message; any other error shows a message box and
        ' leaves the current image in place.
        Try
            If bEmbedded Then
                ' Resource names are prefixed with the assembly's root namespace, so PicNome must
                ' be the file name as embedded.
                PictureObj.Image = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("KilometerPPC." & PicNome))
            ElseIf Path.Trim <> "" Then
                PictureObj.Image = New Bitmap(Path.Trim)
            Else
                PictureObj.Image = New Bitmap(GetAppPath() & PicNome)
            End If
            Return True
        Catch eObjNotFound As DirectoryNotFoundException
            PictureObj.Image = Nothing
            Return False
        Catch eObj As FileNotFoundException
            PictureObj.Image = Nothing
            Return False
        Catch e As Exception
            MsgBox(Err.Number & " - " & e.Message, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    ' Para verificar se uma aplicação já está em execução
    Function IsRunning(ByVal WindowName As String) As Boolean
        ' Returns True and brings the window to the foreground when a top-level window with
        ' exactly this title exists; the side effect happens inside what reads as a plain check.
        Dim WndHView As Integer ' Store the handle of this window
        ' The title is passed as a null-terminated char array to match the declared signature.
        WndHView = FindWindow(Nothing, (WindowName & vbNullChar).ToCharArray)
        If WndHView <> 0 Then
            SetForegroundWindow(WndHView)
            Return True
        Else
            Return False
        End If
    End Function

    ' Para tocar sons
    Sub PlayWave(ByRef Tipo)
        '.net cf
        Dim br As IO.Stream

        ' Only Tipo 1 maps to a sound; any other value leaves br as Nothing and the code beeps
        ' instead.
        Select Case Tipo
            Case 1 '.net compact framework
                br = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("KilometerPPC.MenuPop.wav")
        End Select

        If br Is Nothing Then
            Beep()
            Exit Sub
        End If

        ' A VB array bound is the upper index, so this allocates Length + 1 bytes; the single Read
        ' call fills the first Length of them.
        Dim buffer(CInt(br.Length)) As Byte
        br.Read(buffer, 0, Int(br.Length))
        ' The previous sound is stopped first, and only then is its buffer unpinned, so playback
        ' never reads memory the garbage collector may move.
        If SomPreso.IsAllocated Then PlaySound(Nothing, IntPtr.Zero, 0) : SomPreso.Free()
        ' SND_MEMORY plays straight from the byte array, and with SND_ASYNC it returns at once, so
        ' the buffer stays pinned in SomPreso until the next call replaces it.
        SomPreso = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        PlaySound(buffer, IntPtr.Zero, SND_MEMORY Or SND_ASYNC)
    End Sub

    ' Para alterar o rato
    Sub ShowWaitCursor(ByVal bShowCursor As Boolean)
        Dim iCurID As Int32

        ' True loads and shows the system wait cursor; False sets handle 0, which removes the
        ' cursor.
        If bShowCursor Then
            iCurID = LoadCursor(0, hourGlassCursorID)
        Else
            iCurID = 0
        End If

        SetCursor(iCurID)

    End Sub

    ' Caminho onde está a aplicação
    Public Function GetAppPath() As String
        ' Returns the folder of the running assembly with a trailing separator, so callers can
        ' append a file name directly: "\Program Files\KL\App.exe" becomes "\Program Files\KL\".
        ' If the path has no separator, the root "\" is returned.
        Dim strPath As String = New Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase).LocalPath

        If strPath.LastIndexOf(Path.DirectorySeparatorChar) = -1 Then
            strPath = Path.DirectorySeparatorChar
        Else
            strPath = strPath.Substring(0, strPath.LastIndexOf(Path.DirectorySeparatorChar) + 1)
        End If

        Return strPath
    End Function

    ' Redimensionar as scrollbar
    Public Sub pResizeScrollBar(ByVal InPanel As Microsoft.WindowsCE.Forms.InputPanel, ByVal Scroll As ScrollBar, ByVal Panel As Panel, Optional ByVal TopPanel As Boolean = False)
        ' Sets the bar's visible height from the input panel state. The range is chosen so the
        ' furthest reachable value equals panel height minus visible height, and the panel is then
        ' moved to match the bar's current value.
        If InPanel.Enabled = True Then
            Scroll.Height = SB_HEIGHT_SIP
            Scroll.Maximum = Panel.Height - SB_HEIGHT_SIP
        Else
            Scroll.Height = SB_HEIGHT_NOSIP
            Scroll.Maximum = Panel.Height - SB_HEIGHT_NOSIP
        End If

        ' Example with SIP off and a 400-pixel panel: Maximum 132, LargeChange 133, then Maximum
        ' 264. The reachable value is Maximum − LargeChange + 1 = 132, exactly the hidden part of
        ' the panel.
        Scroll.LargeChange = (Scroll.Maximum / 1) + 1
        Scroll.Maximum = (Scroll.LargeChange * 2) - 2
        ' Pass TopPanel = True to set the bar's range without moving the panel.
        If TopPanel = False Then
            Panel.Top = -Scroll.Value
        End If
    End Sub

    '*******************************************************************************
    ' Function EncDec
    ' Prototipe : Function EncDec(Str2Conv As String, Inc As Int16) As String
    ' Descrição : Função de codificação/descodificação de strings
    '             sem qualquer opção de utilizador
    ' Parametros:
    '             Str2Conv - String de entrada 
    '             Inc      - Deslocamento aplicado a cada caracter
    '*******************************************************************************
    Public Function EncDec(ByRef Str2Conv As String, ByRef Inc As Int16) As String
        ' Shifts each character of the trimmed input by Inc, −Inc, Inc and so on, alternating per
        ' position, so applying the opposite Inc restores the text. Example with −3: "AB" becomes
        ' ">E", and +3 turns ">E" back into "AB". Leading and trailing spaces are lost. If Chr
        ' fails partway, the characters converted so far are returned.
        Dim iCont As Integer, Cont As Integer = 1
        Try
            EncDec = ""
            For iCont = 1 To Str2Conv.Trim.Length
                EncDec = EncDec & Chr(Asc(Mid(Str2Conv.Trim, iCont, 1)) + (Inc * Cont))
                ' Cont flips between 1 and −1, which alternates the shift direction from one
                ' character to the next.
                Cont = Cont * -1
            Next iCont
            Exit Function
        Catch
        End Try
    End Function

    'Funcao que verifica se o valor é Null
    Public Function CEmpty(ByRef ValorEntrada As String, ByRef ValorSaida As String) As String
        ' Blank or whitespace-only input returns the fallback; otherwise the input is returned
        ' untrimmed.
        If Trim(ValorEntrada) = "" Then
            Return ValorSaida
        Else
            Return ValorEntrada
        End If
    End Function

    'Funcao que verifica se o Field é Null
    Public Function CNull(ByRef ValorEntrada As Object, ByRef ValorSaida As String) As String
        ' Only DBNull triggers the fallback; any other value is returned through ToString.
        If IsDBNull(ValorEntrada) Then
            Return ValorSaida
        Else
            Return ValorEntrada.ToString
        End If
    End Function

    ''' <summary>
    ''' Guid's string constructor throws FormatException for text not in a GUID format.
    ''' </summary>
    Public Function String2Guid(ByVal Texto As String) As Guid
        Return New Guid(Texto)
    End Function

    ''' <summary>
    ''' IndexOf is zero-based, so it equals the number of characters before the first null; Mid then
    ''' takes exactly those characters. The input must contain a null, because Mid rejects the
    ''' negative length IndexOf returns otherwise.
    ''' </summary>
    Public Function GetRealString(ByRef Texto As String) As String
        Dim RetVal As String = Trim(Mid(Texto, 1, Texto.IndexOf(Chr(0))))
        Return RetVal
    End Function

    Function GetPureValue(ByRef Valor As String) As Double
        Dim i As Integer
        Dim Number As String = ""

        ' Drops normal and non-breaking spaces, replaces "$" with DecSep, and converts the result
        ' with the current culture. Example: with DecSep ",", "1 234$50" becomes "1234,50", which
        ' is 1234.5 when the culture uses a comma.
        For i = 1 To Len(Valor)
            If Mid(Valor, i, 1) <> ChrW(&HA0) And _
             Mid(Valor, i, 1) <> ChrW(&HA0) And _
             Mid(Valor, i, 1) <> " " Then
                If Mid(Valor, i, 1) = "$" Then
                    Number = Number & DecSep
                Else
                    Number = Number & Mid(Valor, i, 1)
                End If
            End If
        Next i

        ' Placed after the loop, so only a conversion failure is skipped; the function then
        ' returns 0.
        On Error Resume Next

        Return Convert.ToDouble(Number)
    End Function

    ' Gestores de Textos
    Public Function SubstituirTexto(ByVal Texto As String, ByVal Texto_Subst1 As String) As String
        ' Replaces the numbered placeholder "<???1>"; the overloads below handle up to four
        ' placeholders.
        Return Replace(Texto, "<???1>", Texto_Subst1)
    End Function

    Public Function SubstituirTexto(ByVal Texto As String, ByVal Texto_Subst1 As String, ByVal Texto_Subst2 As String) As String
        ' Replacements run in number order, so a placeholder inside an earlier substitute is
        ' replaced by a later one.
        Texto = Replace(Texto, "<???1>", Texto_Subst1)
        Return Replace(Texto, "<???2>", Texto_Subst2)
    End Function

    Public Function SubstituirTexto(ByVal Texto As String, ByVal Texto_Subst1 As String, ByVal Texto_Subst2 As String, ByVal Texto_Subst3 As String) As String
        Texto = Replace(Texto, "<???1>", Texto_Subst1)
        Texto = Replace(Texto, "<???2>", Texto_Subst2)
        Return Replace(Texto, "<???3>", Texto_Subst3)
    End Function

    Public Function SubstituirTexto(ByVal Texto As String, ByVal Texto_Subst1 As String, ByVal Texto_Subst2 As String, ByVal Texto_Subst3 As String, ByVal Texto_Subst4 As String) As String
        Texto = Replace(Texto, "<???1>", Texto_Subst1)
        Texto = Replace(Texto, "<???2>", Texto_Subst2)
        Texto = Replace(Texto, "<???3>", Texto_Subst3)
        Return Replace(Texto, "<???4>", Texto_Subst4)
    End Function

    ' Validações para guardar nas tabelas

    ' Validação de data
    Public Function ValidarData(ByVal Ano As String, ByVal Mes As String, ByVal Dia As String) As Boolean
        ' Returns True only when a day is out of range for its month. All three fields blank, a
        ' blank day, or an in-range day give False through the default return. Non-numeric text
        ' makes CInt or CShort throw to the caller.
        If Ano.Trim = "" And Mes.Trim = "" And Dia.Trim = "" Then
            Return False
        End If

        If Ano.Trim <> "" Then
            ' In a non-leap year DateSerial rolls 29 February over to 1 March, so Day returns 1;
            ' only a leap year returns 29.
            If DateAndTime.Day(DateSerial(CInt(Ano), 2, 29)) = 29 Then
                ' A blank month becomes "0" through CEmpty and falls to Case Else, which allows 31
                ' days.
                Select Case CInt(CEmpty(Mes, "0"))
                    Case 2
                        If Dia.Trim = "" Then
                            Exit Function
                        End If
                        If CShort(Dia) < 1 Or CShort(Dia) > 29 Then
                            Return True
                        End If
                    Case 4, 6, 9, 11
                        If Dia.Trim = "" Then
                            Exit Function
                        End If
                        If CShort(Dia) < 1 Or CShort(Dia) > 30 Then
                            Return True
                        End If
                    Case Else
                        If Dia.Trim = "" Then
                            Exit Function
                        End If
                        If CShort(Dia) < 1 Or CShort(Dia) > 31 Then
                            Return True
                        End If
                End Select
            Else
                Select Case CInt(CEmpty(Mes, "0"))
                    Case 2
                        If Dia.Trim <> "" Then
                            If CShort(Dia) < 1 Or CShort(Dia) > 28 Then
                                Return True
                            End If
                        End If
                    Case 4, 6, 9, 11
                        If Dia.Trim <> "" Then
                            If CShort(Dia) < 1 Or CShort(Dia) > 30 Then
                                Return True
                            End If
                        End If
                    Case Else
                        If Dia.Trim <> "" Then
                            If CShort(Dia) < 1 Or CShort(Dia) > 31 Then
                                Return True
                            End If
                        End If
                End Select
            End If
        Else
            ' Without a year, February allows 29 days. Any month not listed here, including a
            ' blank one, is checked only by the 31-day test after the Select.
            Select Case CInt(CEmpty(Mes, "0"))
                Case 2
                    If Dia.Trim = "" Then
                        Exit Function
                    End If
                    If CShort(Dia) < 1 Or CShort(Dia) > 29 Then
                        Return True
                    End If
                Case 4, 6, 9, 11
                    If Dia.Trim = "" Then
                        Exit Function
                    End If
                    If CShort(Dia) < 1 Or CShort(Dia) > 30 Then
                        Return True
                    End If
            End Select
            If Dia.Trim <> "" Then
                If CShort(Dia) < 1 Or CShort(Dia) > 31 Then
                    Return True
                End If
            End If
        End If
    End Function

    ' Converter dia, mês e ano para formato de data
    Public Function ConvData(ByVal Dia As String, ByVal Mes As String, ByVal Ano As String) As Date
        ' Matches the device's short-date pattern, built with DataSep, to day-first, month-first
        ' or year-first order, builds a "/" separated string in that order for CDate, and returns
        ' the formatted result converted back to Date. A pattern in none of the three groups
        ' returns the default Date value. A parse failure returns 1 January 1900.
        Try
            ' Verificação do formato de data especificado no Painel de Controlo...
            Select Case DateTimeFormatInfo.CurrentInfo.ShortDatePattern.ToString
                ' Each group lists all combinations of one- or two-letter day and month with two-
                ' or four-letter year.
                Case "d" & DataSep & "M" & DataSep & "yy", "d" & DataSep & "M" & DataSep & "yyyy", _
                     "d" & DataSep & "MM" & DataSep & "yy", "d" & DataSep & "MM" & DataSep & "yyyy", _
                     "dd" & DataSep & "M" & DataSep & "yy", "dd" & DataSep & "M" & DataSep & "yyyy", _
                     "dd" & DataSep & "MM" & DataSep & "yy", "dd" & DataSep & "MM" & DataSep & "yyyy"
                    'dd/MM/yy, dd/MM/yyyy, dd-MM-yy, d inválido?
                    Return Format(CDate(Dia & "/" & Mes & "/" & Ano), "dd/MM/yyyy")
                Case "M" & DataSep & "d" & DataSep & "yy", "M" & DataSep & "d" & DataSep & "yyyy", _
                     "MM" & DataSep & "d" & DataSep & "yy", "MM" & DataSep & "d" & DataSep & "yyyy", _
                     "M" & DataSep & "dd" & DataSep & "yy", "M" & DataSep & "dd" & DataSep & "yyyy", _
                     "MM" & DataSep & "dd" & DataSep & "yy", "MM" & DataSep & "dd" & DataSep & "yyyy"
                    'MM/dd/yy, MM/dd/yyyy, MM-dd-yy, M invalido?
                    Return Format(CDate(Mes & "/" & Dia & "/" & Ano), "MM/dd/yyyy")
                Case "yy" & DataSep & "M" & DataSep & "d", "yyyy" & DataSep & "M" & DataSep & "d", _
                     "yy" & DataSep & "MM" & DataSep & "d", "yyyy" & DataSep & "MM" & DataSep & "d", _
                     "yy" & DataSep & "M" & DataSep & "dd", "yyyy" & DataSep & "M" & DataSep & "dd", _
                     "yy" & DataSep & "MM" & DataSep & "dd", "yyyy" & DataSep & "MM" & DataSep & "dd"
                    'yy/MM/dd, yyyy/MM/dd, yy-MM-dd, M invalido?
                    Return Format(CDate(Ano & "/" & Mes & "/" & Dia), "yyyy/MM/dd")
            End Select
        Catch
            ' Retorna uma data por defeito, neste caso 01/01/1900
            ConvData = #1/1/1900#
        End Try
    End Function

    ' Selecciona o item pretendido em qualquer combobox
    Public Sub FindComboItem(ByVal CmbObj As ComboBox, Optional ByVal CodigoNum As Integer = -123, Optional ByVal CodigoString As String = "", Optional ByVal DescString As String = "")
        Dim i As Integer

        ' Clears the selection first, so it stays at −1 when nothing matches.
        CmbObj.SelectedIndex = -1

        ' Número
        If CodigoNum <> -123 Then
            Dim Combo_Num As New C_CombosNumerico
            For i = 0 To CmbObj.Items.Count - 1
                ' Items must be C_CombosNumerico here; casting an item of another type throws.
                Combo_Num = CmbObj.Items(i)
                If Combo_Num.Codigo = CodigoNum Then
                    CmbObj.SelectedIndex = i
                    Exit Sub
                End If
            Next i
            ' String (código)
        ElseIf CodigoString <> "" Then
            Dim Combo_Str_Cod As New C_CombosString
            For i = 0 To CmbObj.Items.Count - 1
                Combo_Str_Cod = CmbObj.Items(i)
                If Combo_Str_Cod.Codigo = CodigoString Then
                    CmbObj.SelectedIndex = i
                    Exit Sub
                End If
            Next i
            ' String (descrição)
        ElseIf DescString <> "" Then
            Dim Combo_Str_Desc As New C_CombosString
            For i = 0 To CmbObj.Items.Count - 1
                Combo_Str_Desc = CmbObj.Items(i)
                If Combo_Str_Desc.Descricao = DescString Then
                    CmbObj.SelectedIndex = i
                    Exit Sub
                End If
            Next i
        End If

        ' Reached only when no item matched or no search value was given.
        CmbObj.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Selects the item whose Codigo equals the GUID. Guid.Empty selects nothing, which also keeps
    ''' the "all" and separator rows added by CarregarComboGUID from ever being chosen here.
    ''' </summary>
    Public Sub FindComboItemGUID(ByVal CmbObj As ComboBox, ByVal CodigoGuid As Guid)
        Dim i As Integer, Combo_Guid As New C_CombosGUID
        CmbObj.SelectedIndex = -1
        ' Items must be C_CombosGUID; the Opt version below does the same for C_CombosGUIDOpcional
        ' items.
        If CodigoGuid.Equals(Guid.Empty) = False Then
            For i = 0 To CmbObj.Items.Count - 1
                Combo_Guid = CmbObj.Items(i)
                If CodigoGuid.Equals(Combo_Guid.Codigo) = True Then
                    CmbObj.SelectedIndex = i
                    CmbObj.Refresh()
                    Exit Sub
                End If
            Next i
        End If
    End Sub

    Public Sub FindComboItemGUIDOpt(ByVal CmbObj As ComboBox, ByVal CodigoGuid As Guid)
        Dim i As Integer, Combo_Guid As New C_CombosGUIDOpcional
        CmbObj.SelectedIndex = -1
        If CodigoGuid.Equals(Guid.Empty) = False Then
            For i = 0 To CmbObj.Items.Count - 1
                Combo_Guid = CmbObj.Items(i)
                If CodigoGuid.Equals(Combo_Guid.Codigo) = True Then
                    CmbObj.SelectedIndex = i
                    CmbObj.Refresh()
                    Exit Sub
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Fills the combo from every row of TabelaCombo, ordered by CampoDesc, with numeric or string
    ''' codes. A 100-dash separator row is appended whose code is −123 or "", the same values
    ''' FindComboItem treats as no search value. Nothing is selected afterwards.
    ''' </summary>
    Public Sub CarregarCombo(ByVal Numerico As Boolean, ByVal TabelaCombo As String, ByVal CmbBoxObj As ComboBox, ByVal CampoCodigo As String, ByVal CampoDesc As String, Optional ByVal WhereClause As String = "")
        ' Each call opens its own connection from the shared connection string plus a Password
        ' part, and Finally closes it.
        Dim RenvotiaDBCE As New SqlServerCe.SqlCeConnection(M_Principal.RenvotiaDBCE.ConnectionString & ";Password = " & EncDec("", CShort(-1)).Trim)
        Dim R_Combos As SqlServerCe.SqlCeDataReader, CDBCE_Combos As SqlServerCe.SqlCeCommand

        ' WhereClause is inserted as raw SQL without the WHERE keyword; table and field names are
        ' concatenated the same way.
        If WhereClause = "" Then
            CDBCE_Combos = New SqlServerCe.SqlCeCommand("SELECT * FROM " & TabelaCombo & " ORDER BY " & CampoDesc, RenvotiaDBCE)
        Else
            CDBCE_Combos = New SqlServerCe.SqlCeCommand("SELECT * FROM " & TabelaCombo & " WHERE " & WhereClause & " ORDER BY " & CampoDesc, RenvotiaDBCE)
        End If
        Try
            RenvotiaDBCE.Open()
            R_Combos = CDBCE_Combos.ExecuteReader
            ' Items are cleared only after the query succeeds, so a failed query leaves the old
            ' list in place.
            CmbBoxObj.Items.Clear()
            If Numerico Then
                While R_Combos.Read
                    Dim Combo_Num As New C_CombosNumerico
                    Combo_Num.Codigo = CType(R_Combos.Item(CampoCodigo), Integer)
                    Combo_Num.Descricao = R_Combos.Item(CampoDesc).ToString & ""
                    CmbBoxObj.Items.Add(Combo_Num)
                End While
                Dim Combo_Alinha As New C_CombosNumerico
                Combo_Alinha.Codigo = -123
                Combo_Alinha.Descricao = New String("-"c, 100)
                CmbBoxObj.Items.Add(Combo_Alinha)
            Else
                While R_Combos.Read
                    Dim Combo_Str As New C_CombosString
                    Combo_Str.Codigo = R_Combos.Item(CampoCodigo).ToString & ""
                    Combo_Str.Descricao = R_Combos.Item(CampoDesc).ToString & ""
                    CmbBoxObj.Items.Add(Combo_Str)
                End While
                Dim Combo_Align As New C_CombosString
                Combo_Align.Codigo = ""
                Combo_Align.Descricao = New String("-"c, 100)
                CmbBoxObj.Items.Add(Combo_Align)
            End If
            CmbBoxObj.SelectedIndex = -1
        Catch e As SqlServerCe.SqlCeException
            MsgBox(e.NativeError & "-" & e.Message, MsgBoxStyle.Critical)
        Catch eg As Exception
            MsgBox(Err.Number & " - " & eg.Message, MsgBoxStyle.Critical)
        Finally
            ' The reader is still Nothing if Open or ExecuteReader failed, hence the check.
            If Not R_Combos Is Nothing Then R_Combos.Close()
            RenvotiaDBCE.Close()
        End Try
    End Sub

    Public Sub CarregarComboGUID(ByVal TabelaCombo As String, ByVal CmbBoxObj As ComboBox, ByVal CampoCodigo As String, ByVal CampoDesc As String, Optional ByVal WhereClause As String = "", Optional ByVal Todos As Boolean = False, Optional ByVal OrderByDir As String = "", Optional ByVal CampoOpcional As String = "", Optional ByVal CampoOrderBy As String = "", Optional ByVal Statement As String = "")
        Dim RenvotiaDBCE As New SqlServerCe.SqlCeConnection(M_Principal.RenvotiaDBCE.ConnectionString & ";Password = " & EncDec("", CShort(-1)).Trim)
        Dim CDBCE_Combos As New SqlServerCe.SqlCeCommand, R_Combos As SqlServerCe.SqlCeDataReader, Ow As String, OrderBy As String
        CDBCE_Combos.Connection = RenvotiaDBCE
        Ow = ""
        OrderBy = ""
        If WhereClause <> "" Then Ow = " WHERE " & WhereClause
        ' CampoOrderBy replaces the description ordering and makes OrderByDir ignored. Example:
        ' table T, WhereClause "A=1", OrderByDir "DESC" gives "SELECT * FROM T WHERE A=1 ORDER BY
        ' <CampoDesc> DESC".
        If CampoOrderBy = "" Then
            OrderBy = " ORDER BY " & CampoDesc & " " & OrderByDir
        Else
            OrderBy = " ORDER BY " & CampoOrderBy & " "
        End If
        If Statement.Trim = "" Then
            CDBCE_Combos.CommandText = "SELECT * FROM " & TabelaCombo & Ow & OrderBy
        Else
            CDBCE_Combos.CommandText = "SELECT " & Statement & " FROM " & TabelaCombo & Ow & OrderBy
        End If
        Try
            RenvotiaDBCE.Open()
            R_Combos = CDBCE_Combos.ExecuteReader
            CmbBoxObj.Items.Clear()
            While R_Combos.Read
                If CampoOpcional.Trim = "" Then
                    Dim Combo_Guid As New C_CombosGUID
                    Combo_Guid.Codigo = CType(R_Combos.Item(CampoCodigo), Guid)
                    Combo_Guid.Descricao = R_Combos.Item(CampoDesc).ToString & ""
                    CmbBoxObj.Items.Add(Combo_Guid)
                Else
                    Dim Combo_GuidOpt As New C_CombosGUIDOpcional
                    Combo_GuidOpt.Codigo = CType(R_Combos.Item(CampoCodigo), Guid)
                    Combo_GuidOpt.Descricao = R_Combos.Item(CampoDesc).ToString & ""
                    Combo_GuidOpt.Opcional = R_Combos.Item(CampoOpcional).ToString & ""
                    CmbBoxObj.Items.Add(Combo_GuidOpt)
                End If
            End While
            ' The "all" text comes from LoadResGlobal with key AppIdioma & "_Todos".
            If Todos Then
                If CampoOpcional.Trim = "" Then
                    Dim Combo_Guid As New C_CombosGUID
                    Combo_Guid.Codigo = Guid.Empty
                    Combo_Guid.Descricao = LoadResGlobal.GetString(AppIdioma & "_Todos")
                    CmbBoxObj.Items.Add(Combo_Guid)
                Else
                    Dim Combo_GuidOpt As New C_CombosGUIDOpcional
                    Combo_GuidOpt.Codigo = Guid.Empty
                    Combo_GuidOpt.Descricao = LoadResGlobal.GetString(AppIdioma & "_Todos")
                    CmbBoxObj.Items.Add(Combo_GuidOpt)
                End If
            End If
            If CampoOpcional.Trim = "" Then
                Dim Combo_Guid As New C_CombosGUID
                Combo_Guid.Codigo = Guid.Empty
                Combo_Guid.Descricao = New String("-"c, 100)
                CmbBoxObj.Items.Add(Combo_Guid)
            Else
                Dim Combo_GuidOpt As New C_CombosGUIDOpcional
                Combo_GuidOpt.Codigo = Guid.Empty
                Combo_GuidOpt.Descricao = New String("-"c, 100)
                CmbBoxObj.Items.Add(Combo_GuidOpt)
            End If
            CmbBoxObj.SelectedIndex = -1
        Catch e As SqlServerCe.SqlCeException
            MsgBox(e.NativeError & "-" & e.Message, MsgBoxStyle.Critical)
        Catch eg As Exception
            MsgBox(Err.Number & " - " & eg.Message, MsgBoxStyle.Critical)
        Finally
            If Not R_Combos Is Nothing Then R_Combos.Close()
            RenvotiaDBCE.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the combo with the distinct values of one field, using each value as both code and
    ''' description, then appends the usual dash separator row with code "".
    ''' </summary>
    Public Sub CarregarComboDesc(ByVal TabelaCombo As String, ByVal CmbBoxObj As ComboBox, ByVal CampoDesc As String, Optional ByVal WhereClause As String = "")

        Dim RenvotiaDBCE As New SqlServerCe.SqlCeConnection(M_Principal.RenvotiaDBCE.ConnectionString & ";Password = " & EncDec("", CShort(-1)).Trim)
        Dim R_Combos As SqlServerCe.SqlCeDataReader, CDBCE_Combos As SqlServerCe.SqlCeCommand

        If WhereClause = "" Then
            CDBCE_Combos = New SqlServerCe.SqlCeCommand("SELECT DISTINCT (" & CampoDesc & ") FROM " & TabelaCombo & " ORDER BY " & CampoDesc, RenvotiaDBCE)
        Else
            CDBCE_Combos = New SqlServerCe.SqlCeCommand("SELECT DISTINCT (" & CampoDesc & ") FROM " & TabelaCombo & " WHERE " & WhereClause & " ORDER BY " & CampoDesc, RenvotiaDBCE)
        End If
        Try
            RenvotiaDBCE.Open()
            R_Combos = CDBCE_Combos.ExecuteReader
            CmbBoxObj.Items.Clear()
            While R_Combos.Read
                Dim Combo_Str_D As New C_CombosString
                Combo_Str_D.Codigo = R_Combos.Item(CampoDesc).ToString & ""
                Combo_Str_D.Descricao = R_Combos.Item(CampoDesc).ToString & ""
                CmbBoxObj.Items.Add(Combo_Str_D)
            End While
            Dim Combo_Str As New C_CombosString
            Combo_Str.Codigo = ""
            Combo_Str.Descricao = New String("-"c, 100)
            CmbBoxObj.Items.Add(Combo_Str)
            CmbBoxObj.SelectedIndex = -1
        Catch e As SqlServerCe.SqlCeException
            MsgBox(e.NativeError & "-" & e.Message, MsgBoxStyle.Critical)
        Catch eg As Exception
            MsgBox(Err.Number & " - " & eg.Message, MsgBoxStyle.Critical)
        Finally
            If Not R_Combos Is Nothing Then R_Combos.Close()
            RenvotiaDBCE.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Same query building as CarregarComboGUID for a ListBox, without the optional field, the
    ''' "all" row or a separator, and without resetting the selection.
    ''' </summary>
    Public Sub CarregarLstGUID(ByVal TabelaCombo As String, ByVal LstBoxObj As ListBox, ByVal CampoCodigo As String, ByVal CampoDesc As String, Optional ByVal WhereClause As String = "", Optional ByVal OrderByDir As String = "", Optional ByVal CampoOrderBy As String = "")
        Dim RenvotiaDBCE As New SqlServerCe.SqlCeConnection(M_Principal.RenvotiaDBCE.ConnectionString & ";Password = " & EncDec("", CShort(-1)).Trim)
        Dim CDBCE_Combos As New SqlServerCe.SqlCeCommand, R_Combos As SqlServerCe.SqlCeDataReader, Ow As String, OrderBy As String
        CDBCE_Combos.Connection = RenvotiaDBCE
        Ow = ""

        OrderBy = ""
        If WhereClause <> "" Then Ow = " WHERE " & WhereClause
        If CampoOrderBy = "" Then
            OrderBy = " ORDER BY " & CampoDesc & " " & OrderByDir
        Else
            OrderBy = " ORDER BY " & CampoOrderBy & " "
        End If
        CDBCE_Combos.CommandText = "SELECT * FROM " & TabelaCombo & Ow & OrderBy
        Try
            RenvotiaDBCE.Open()
            R_Combos = CDBCE_Combos.ExecuteReader
            LstBoxObj.Items.Clear()
            While R_Combos.Read
                Dim Combo_Guid As New C_CombosGUID
                Combo_Guid.Codigo = CType(R_Combos.Item(CampoCodigo), Guid)
                Combo_Guid.Descricao = R_Combos.Item(CampoDesc).ToString & ""
                LstBoxObj.Items.Add(Combo_Guid)
            End While
        Catch e As SqlServerCe.SqlCeException
            MsgBox(e.NativeError & "-" & e.Message, MsgBoxStyle.Critical)
        Catch eg As Exception
            MsgBox(Err.Number & " - " & eg.Message, MsgBoxStyle.Critical)
        Finally
            If Not R_Combos Is Nothing Then R_Combos.Close()
            RenvotiaDBCE.Close()
        End Try
    End Sub

    ' Função que valida o serial Number
    Public Function ValidarSerialNumber(ByVal SerialNum2Validate As String, ByVal CriaFile As Boolean) As Boolean
        ' Accepts a 16-character "8135-######-####" code whose digit checksum is divisible by 7.
        ' With CriaFile False it returns True after the check; with CriaFile True it replaces the
        ' licence file under \Windows, which holds the encoded serial and gActiveID, and sets
        ' gProdID. Any exception, including too few groups or a non-digit, returns False.
        Try
            ' Um signed Serial Number tem de ter 16 digitos: "8135-######-####"
            If SerialNum2Validate.Length <> 16 Then
                Return False
            End If

            ' Converts to upper case before splitting on "-".
            SerialNum2Validate = SerialNum2Validate.ToUpper

            Dim Splitted As String() = SerialNum2Validate.Split("-")

            If Not Splitted(0).Equals("8135") Then
                Return False
            End If

            ' The total starts with the first digit of the "8135" group.
            Dim Total As Integer = Splitted(0).Substring(CType("0", Integer), 1), i As Integer
            ' O Serial Number tem de ser divisível por 7 ...
            For i = 0 To Splitted(1).Length - 1
                ' The first digit of each later group is skipped. Example "8135-123456-7890": 8 +
                ' (2+3+4+5+6) + (8+9+0) = 45, and 45 Mod 7 = 3, so the code is rejected.
                If i <> CDbl("0") Then Total += Splitted(1).Substring(i, 1)
            Next

            For i = 0 To Splitted(2).Length - 1
                If i <> CDbl("0") Then Total += Splitted(2).Substring(i, 1)
            Next

            If Total Mod 7 <> 0 Then
                Return False
            End If

            ' The existing file is deleted first, so the write below always runs when CriaFile is
            ' True.
            If CriaFile Then
                If File.Exists("\Windows\" & "ce_ap" & "KL".ToLower & ".dll") Then
                    File.Delete("\Windows\" & "ce_ap" & "KL".ToLower & ".dll")
                End If
            Else
                Return True
            End If

            ' Gravação dos códigos de licenciamentos externos
            If Not File.Exists("\Windows\" & "ce_ap" & "KL".ToLower & ".dll") Then
                Dim oFileStream1 As New FileStream("\Windows\" & "ce_ap" & "KL".ToLower & ".dll", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write)
                Dim oStreamWriter1 As New StreamWriter(oFileStream1, System.Text.Encoding.Default)

                oStreamWriter1.WriteLine(EncDec(SerialNum2Validate, CShort(-3)))
                oStreamWriter1.WriteLine(EncDec(gActiveID, CShort(-3)))

                oStreamWriter1.Close()
                oFileStream1.Close()

                Dim oFile2copy As New FileInfo("\Windows\" & "ce_ap" & "KL".ToLower & ".dll")
                ' The file is written first and only then marked Hidden and System.
                oFile2copy.Attributes = FileAttributes.Hidden Or FileAttributes.System
                gProdID = SerialNum2Validate
            End If

            Return True

        Catch e As Exception
            Return False
        End Try

    End Function

    ' Função que valida o Active Number
    Public Function ValidarActiveNumber(ByVal SerialNum2Validate As String) As Boolean
        ' Checks an 11-character "######-####" activation code against the device code from
        ' CalcularID and gProdID. On success it rewrites the licence file, stores the code in
        ' gActiveID and the registry, and clears Block, but only if the licence file already
        ' exists. Without the file nothing is stored and the result is still True. Any exception
        ' returns False.
        Try
            ' Um Active Number tem de ter 11 digitos: "######-####"
            If SerialNum2Validate.Length <> 11 Then
                Return False
            End If

            Dim Splitted As String() = SerialNum2Validate.Split("-")

            ' CalcularID is called here and again below; a Nothing result throws and the function
            ' returns False.
            Dim Splitted2 As String() = CalcularID.Split("-")

            ' Divides the device code's first group by its second. Example "111301-2345": 111301 /
            ' 2345 ≈ 47.4631.
            Dim Resultado As Decimal = (CInt(Splitted2(0)) / CInt(Splitted2(1)))
            ' The "000.0000" format uses the culture's decimal separator, so commas are first
            ' changed to dots and then dots to dashes, giving "047-4631" in the example.
            Dim StrResultado As String = Replace(Replace(Resultado.ToString("000.0000").ToString, ",", "."), ".", "-")

            Dim Splitted3 As String() = StrResultado.Split("-")

            ' The activation code's second group must equal those four rounded decimal digits.
            If Not Splitted3(1).Equals(Splitted(1)) Then
                Return False
            End If

            ' The first three characters of the activation code must be, in order, the sixth
            ' character of gProdID, "8", and the first character of the device code.
            If Not Splitted(0).Substring(CType("0", Integer), 1).Equals(gProdID.Substring(5 + CType("0", Integer), 1)) Then
                Return False
            End If

            If Not Splitted(0).Substring(CType("0", Integer) + 1, 1).Equals("8135".Substring(CType("0", Integer), 1)) Then
                Return False
            End If

            If Not Splitted(0).Substring(CType("0", Integer) + 2, 1).Equals(CalcularID.Tostring.Substring(CType("0", Integer), 1)) Then
                Return False
            End If

            ' Gravação dos códigos de licenciamentos externos
            If File.Exists("\Windows\" & "ce_ap" & "KL".ToLower & ".dll") Then
                ' The old file is deleted and rewritten with the encoded product id and the new
                ' activation code.
                File.Delete("\Windows\" & "ce_ap" & "KL".ToLower & ".dll")

                Dim oFileStream1 As New FileStream("\Windows\" & "ce_ap" & "KL".ToLower & ".dll", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write)
                Dim oStreamWriter1 As New StreamWriter(oFileStream1, System.Text.Encoding.Default)

                oStreamWriter1.WriteLine(EncDec(gProdID, CShort(-3)))
                oStreamWriter1.WriteLine(EncDec(SerialNum2Validate, CShort(-3)))

                oStreamWriter1.Close()
                oFileStream1.Close()

                Dim oFile2copy As New FileInfo("\Windows\" & "ce_ap" & "KL".ToLower & ".dll")
                oFile2copy.Attributes = FileAttributes.Hidden Or FileAttributes.System
                gActiveID = SerialNum2Validate

                ' Failures of these two registry writes are ignored; the result is still True.
                Try
                    RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", EncDec(gActiveID, CShort(-3)), "ActiveID")
                Catch ex0 As Exception
                End Try

                Try
                    RegKeySoftwareRenvotia.SetKeyValue("KL v2.1", False, "Block")
                Catch ex1 As Exception
                End Try
            End If

            Return True

        Catch e As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Counts rows through the shared RenvotiaDBCE connection, opening it when it is closed.
    ''' MainWhereTMP is appended raw, so it must include its own "WHERE". Returns −1 on any error.
    ''' </summary>
    Public Function ContaRegistos(ByVal MainTableTMP As String, Optional ByVal MainWhereTMP As String = "") As Integer
        Try
            If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
            Dim CMD As New SqlServerCe.SqlCeCommand("SELECT Count(1) as Total FROM " & MainTableTMP & " " & MainWhereTMP, RenvotiaDBCE)
            ContaRegistos = CType(CMD.ExecuteScalar, Integer)
        Catch
            ContaRegistos = -1
        Finally
            ' The shared connection is closed even if it was already open before the call.
            RenvotiaDBCE.Close()
        End Try
    End Function

    ''' <summary>
    ''' Shifts every character by +3 when Protege is True and by −3 otherwise. Example: "AB" becomes
    ''' "DE" and back.
    ''' </summary>
    Public Function ProtecTexto(ByVal Protege As Boolean, ByVal strOriginal As String, Optional ByVal strGUID As String = "") As String
        Dim i As Int16, intChange As Int16, strAux As String = strOriginal
        intChange = 3
        For i = 0 To strAux.Length - 1
            Try
                If Protege Then
                    ' The result variable starts as Nothing, and concatenating onto it behaves as
                    ' an empty string.
                    ProtecTexto = ProtecTexto & Chr(Asc(strAux.Substring(i, 1)) + intChange)
                Else
                    ProtecTexto = ProtecTexto & Chr(Asc(strAux.Substring(i, 1)) - intChange)
                End If
            Catch Ex As Exception
                ' When Chr rejects the shifted code outside 0–255, an accented vowel or cedilla is
                ' replaced by its plain letter and that letter is shifted instead, so the accent
                ' is lost.
                If Asc(strAux.Substring(i, 1)) + intChange < 0 OrElse Asc(strAux.Substring(i, 1)) + intChange > 255 Then
                    Dim strChar As String = strAux.Substring(i, 1), strNew As String
                    Select Case strChar
                        Case "A", "Á", "À", "Ã", "Â", "Ä"
                            strNew = "A"
                        Case "a", "á", "à", "ã", "â", "ä"
                            strNew = "a"
                        Case "E", "É", "Ê", "È"
                            strNew = "E"
                        Case "e", "é", "ê", "è"
                            strNew = "e"
                        Case "I", "Í", "Ì"
                            strNew = "I"
                        Case "i", "á", "ì"
                            strNew = "i"
                        Case "O", "Ó", "Ô", "Õ", "Ö", "Ò"
                            strNew = "O"
                        Case "o", "ó", "ô", "õ", "ö", "ò"
                            strNew = "o"
                        Case "U", "Ù", "Ú"
                            strNew = "U"
                        Case "u", "ù", "ú"
                            strNew = "u"
                        Case "C", "Ç"
                            strNew = "C"
                        Case "c", "ç"
                            strNew = "c"
                    End Select

                    If Protege Then
                        ProtecTexto = ProtecTexto & Chr(Asc(strNew) + intChange)
                    Else
                        ProtecTexto = ProtecTexto & Chr(Asc(strNew) - intChange)
                    End If
                End If
            End Try

        Next i
    End Function

    ''' <summary>
    ''' Makes random version-4 GUIDs from CryptGenRandom; the private constructor leaves only the
    ''' shared NewGuid. RegistryKeys uses it for the PPC_ID value.
    ''' </summary>
    Public Class PocketGuid
        Private Sub New()
        End Sub
        Public Shared Function NewGuid() As Guid
            ' 16 bytes, the size Guid's byte-array constructor requires.
            Dim bytes As Byte() = New Byte(15) {}

            Dim providerHandle As IntPtr = IntPtr.Zero

            Dim result As Guid = Guid.Empty

            Try

                ' CRYPT_VERIFYCONTEXT gets a provider without a key container, which is enough for
                ' random bytes. Either failure throws SystemException to the caller.
                If Not WinApi.CryptAcquireContext(providerHandle, Nothing, Nothing, WinApi.PROV_RSA_FULL, WinApi.CRYPT_VERIFYCONTEXT) Then
                    Throw New SystemException("Failed" & vbTab & "to acquire cryptography" & vbTab & "handle.")
                End If

                If Not WinApi.CryptGenRandom(providerHandle, bytes.Length, bytes) Then
                    Throw New SystemException("Failed" & vbTab & "to generate" & vbTab & "cryptography random" & vbTab & "bytes.")
                End If

                ' Keeps the low six bits of byte 8 and sets the top two to binary 10, the standard
                ' variant. Example: &HFF becomes &H3F, then &HBF.
                bytes(ConstValues.VariantByte) = CByte((CInt(bytes(ConstValues.VariantByte)) And ConstValues.VariantByteMask))
                bytes(ConstValues.VariantByte) = CByte((CInt(bytes(ConstValues.VariantByte)) Or (CInt(GuidVariant.Standard) << ConstValues.VariantByteShift)))

                ' In Guid's byte layout, byte 7 is the high byte of the third field. Its high
                ' nibble is set to 4 for a random GUID. Example: &HFF becomes &H0F, then &H4F.
                bytes(ConstValues.VersionByte) = CByte((CInt(bytes(ConstValues.VersionByte)) And ConstValues.VersionByteMask))
                bytes(ConstValues.VersionByte) = CByte((CInt(bytes(ConstValues.VersionByte)) Or (CInt(GuidVersion.Random) << ConstValues.VersionByteShift)))

                Dim newGuidValue As New Guid(bytes)


                result = newGuidValue


            Finally
                ' The context is released only if it was acquired, and Finally runs on the throw
                ' paths as well.
                If Not providerHandle.Equals(IntPtr.Zero) Then
                    WinApi.CryptReleaseContext(providerHandle, 0)
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' P/Invoke declarations for the CryptoAPI functions exported by coredll on Windows CE.
        ''' </summary>
        Private Class WinApi
            Public Sub New()
            End Sub



            Public Const PROV_RSA_FULL As Integer = 1

            ''' <summary>
            ''' The hexadecimal literal is negative as an Integer but has the 32-bit pattern of the
            ''' CRYPT_VERIFYCONTEXT flag.
            ''' </summary>
            Public Const CRYPT_VERIFYCONTEXT As Integer = &HF0000000


            <DllImport("coredll.dll")> _
            Public Shared Function CryptAcquireContext(ByRef phProv As IntPtr, ByVal pszContainer As String, ByVal pszProvider As String, ByVal dwProvType As Integer, ByVal dwFlags As Integer) As Boolean
            End Function


            <DllImport("coredll.dll")> _
            Public Shared Function CryptReleaseContext(ByVal hProv As IntPtr, ByVal dwFlags As Integer) As Boolean
            End Function


            <DllImport("coredll.dll")> _
            Public Shared Function CryptGenRandom(ByVal hProv As IntPtr, ByVal dwLen As Integer, ByVal pbBuffer As Byte()) As Boolean
            End Function
        End Class

        ''' <summary>
        ''' Only Standard is used, shifted into the top two bits of the variant byte.
        ''' </summary>
        Private Enum GuidVariant As Integer
            ReservedNCS = 0
            Standard = 2
            ReservedMicrosoft = 6
            ReservedFuture = 7
        End Enum

        ''' <summary>
        ''' Only Random is used, shifted into the high nibble of the version byte.
        ''' </summary>
        Private Enum GuidVersion As Integer
            TimeBased = 1
            Reserved = 2
            NameBased = 3
            Random = 4
        End Enum

        ''' <summary>
        ''' Byte positions, masks and shifts used by NewGuid when it writes the variant and version
        ''' bits.
        ''' </summary>
        Private Class ConstValues
            Public Sub New()
            End Sub

            Public Const ByteArraySize As Integer = 16
            Public Const VariantByte As Integer = 8
            Public Const VariantByteMask As Integer = &H3F
            Public Const VariantByteShift As Integer = 6
            Public Const VersionByte As Integer = 7
            Public Const VersionByteMask As Integer = &HF
            Public Const VersionByteShift As Integer = 4
        End Class
    End Class


End Module
