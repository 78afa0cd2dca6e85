' Stand-in for OpenNETCF.WinAPI (Registry.RegKey and Core) of the Pocket PC.
' Written for this project: the registry is kept in a text file beside the program
' (registry.txt), so that what the program stores in it (the trial's start date among
' other things) lasts between runs, as the device's registry does.
Imports System.IO

Namespace OpenNETCF.WinAPI

    Public Class Core
        Public Enum KeyDisposition
            NewOrExisting = 0
        End Enum

        Public Enum SystemFolders
            Personal = 5
        End Enum

        ' Opens the file with this desktop's opener; a missing file raises FileNotFoundException
        Public Shared Sub ShellExecute(ByVal FileName As String, ByVal Parameters As String)
            If Not File.Exists(FileName) Then Throw New FileNotFoundException("File not found: " & FileName, FileName)
            Dim Abrir As New Diagnostics.ProcessStartInfo("xdg-open", """" & FileName & """ " & Parameters)
            Abrir.UseShellExecute = False
            Abrir.RedirectStandardOutput = True
            Abrir.RedirectStandardError = True
            Diagnostics.Process.Start(Abrir)
        End Sub

        Public Shared Function GetSystemFolderPath(ByVal Folder As SystemFolders) As String
            ' In this stub the Folder argument is ignored and the user's Personal folder is always
            ' returned, whereas the device call resolves the folder it is given.
            Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End Function
    End Class

    Namespace Registry

        Public Class RegKey
            Public Const _HKEY_CURRENT_USER As Integer = &H80000001
            Public Const _HKEY_LOCAL_MACHINE As Integer = &H80000002
            Private Const ERROR_FILE_NOT_FOUND As Integer = 2

            ' Where the registry file lives; a test may point it elsewhere
            Public Shared FilePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry.txt")

            Private KeyPath As String = ""

            Private Shared Function Root(ByVal hKey As Integer) As String
                ' In this stub any handle other than HKEY_CURRENT_USER is stored under HKLM, while
                ' the device registry also has roots such as HKEY_CLASSES_ROOT and HKEY_USERS.
                If hKey = _HKEY_CURRENT_USER Then Return "HKCU"
                Return "HKLM"
            End Function

            ' The file: one line a key ("K<tab>path") or a value ("V<tab>path<tab>name<tab>type<tab>data")
            Private Shared Function Load() As List(Of String())
                Dim Lines As New List(Of String())
                If File.Exists(FilePath) Then
                    For Each Line As String In File.ReadAllLines(FilePath)
                        If Line <> "" Then Lines.Add(Line.Split(ControlChars.Tab))
                    Next
                End If
                Return Lines
            End Function

            Private Shared Sub Save(ByVal Lines As List(Of String()))
                File.WriteAllLines(FilePath, Lines.ConvertAll(Function(l) String.Join(ControlChars.Tab, l)).ToArray)
            End Sub

            Private Shared Function KeyExists(ByVal Lines As List(Of String()), ByVal KeyName As String) As Boolean
                Return Lines.Exists(Function(l) l(0) = "K" AndAlso String.Equals(l(1), KeyName, StringComparison.OrdinalIgnoreCase))
            End Function

            Public Function Open(ByVal hKey As Integer, ByVal SubKey As String) As Integer
                KeyPath = Root(hKey) & "\" & SubKey
                If KeyExists(Load(), KeyPath) Then Return 0
                Return ERROR_FILE_NOT_FOUND
            End Function

            Public Function Create(ByVal Parent As RegKey, ByVal SubKey As String, ByVal ClassName As String, ByVal Disposition As Core.KeyDisposition) As Integer
                Dim Lines As List(Of String()) = Load()
                Dim Name As String = ""
                For Each Part As String In (Parent.KeyPath & "\" & SubKey).Split("\"c)
                    Name = If(Name = "", Part, Name & "\" & Part)
                    If Not KeyExists(Lines, Name) Then Lines.Add(New String() {"K", Name})
                Next
                Save(Lines)
                Return 0
            End Function

            ' Sets ValueName in the sub-key SubKey of this key (String, Boolean or a number)
            Public Function SetKeyValue(ByVal SubKey As String, ByVal Value As Object, ByVal ValueName As String) As Integer
                Dim Lines As List(Of String()) = Load()
                Dim Name As String = KeyPath & "\" & SubKey
                If Not KeyExists(Lines, Name) Then Return ERROR_FILE_NOT_FOUND
                Lines.RemoveAll(Function(l) l(0) = "V" AndAlso String.Equals(l(1), Name, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(l(2), ValueName, StringComparison.OrdinalIgnoreCase))
                Dim Tipo As String, Dados As String
                If TypeOf Value Is Boolean Then
                    Tipo = "B" : Dados = CStr(CBool(Value))
                ElseIf TypeOf Value Is Byte() Then
                    Tipo = "X" : Dados = Convert.ToBase64String(CType(Value, Byte()))
                ElseIf TypeOf Value Is String Then
                    Tipo = "S" : Dados = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(CStr(Value)))
                Else
                    Tipo = "D" : Dados = CLng(Value).ToString(Globalization.CultureInfo.InvariantCulture)
                End If
                Lines.Add(New String() {"V", Name, ValueName, Tipo, Dados})
                Save(Lines)
                Return 0
            End Function

            Private Function Find(ByVal ValueName As String) As String()
                Dim Found As String() = Load().Find(Function(l) l(0) = "V" AndAlso String.Equals(l(1), KeyPath, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(l(2), ValueName, StringComparison.OrdinalIgnoreCase))
                If Found Is Nothing Then Throw New Exception("The registry value " & ValueName & " does not exist.")
                Return Found
            End Function

            ' A string comes back as the registry holds it, with its terminating null; a number as its digits
            Public Sub QueryValue(ByRef Value As String, ByVal ValueName As String, ByVal MaxLength As Integer)
                Dim Found As String() = Find(ValueName)
                Select Case Found(3)
                    Case "S" : Value = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Found(4))) & ChrW(0)
                    Case "X" : Value = Text.Encoding.Unicode.GetString(Convert.FromBase64String(Found(4)))
                    Case Else : Value = Found(4)
                End Select
                If Value.Length > MaxLength Then Value = Value.Substring(0, MaxLength)
            End Sub

            Public Sub QueryValue(ByRef Value As Boolean, ByVal ValueName As String, ByVal MaxLength As Integer)
                Dim Found As String() = Find(ValueName)
                If Found(3) = "D" Then Value = CLng(Found(4)) <> 0 Else Value = CBool(Found(4))
            End Sub

            Public Sub QueryValue(ByRef Value As Byte(), ByVal ValueName As String, ByVal MaxLength As Integer)
                Dim Found As String() = Find(ValueName)
                If Found(3) = "S" Then
                    Value = Text.Encoding.Unicode.GetBytes(Text.Encoding.UTF8.GetString(Convert.FromBase64String(Found(4))))
                Else
                    Value = Convert.FromBase64String(Found(4))
                End If
            End Sub
        End Class

    End Namespace

End Namespace
