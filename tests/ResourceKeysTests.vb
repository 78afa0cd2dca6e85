Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' Every key the program reads through LoadResGlobal, LoadResGeral or a form's LoadResLocal must
''' exist, in both languages a user can choose, in the .resx file that manager loads.
''' </summary>
Public Class ResourceKeysTests

    Private Shared ReadOnly Idiomas As String() = {"en", "pt"}

    ' Keys the code builds at run time: literal prefix -> the suffixes it can take.
    ' F_Export reads "despesa" & desp_Tipo, and the expense types are 0 to 3.
    Private Shared ReadOnly Calculadas As New Dictionary(Of String, String()) From {
        {"despesa", New String() {"0", "1", "2", "3"}}}

    Private Shared Function PastaSrc() As String
        Dim dir As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do While dir IsNot Nothing
            If File.Exists(Path.Combine(dir.FullName, "src", "KilometerPPC.vbproj")) Then Return Path.Combine(dir.FullName, "src")
            dir = dir.Parent
        Loop
        Throw New DirectoryNotFoundException("No folder holding src/KilometerPPC.vbproj above " & AppDomain.CurrentDomain.BaseDirectory)
    End Function

    Private Shared Function LerTexto(ByVal ficheiro As String) As String
        ' Comment lines are dropped and line continuations joined, so each call reads as one line.
        Dim linhas As IEnumerable(Of String) = File.ReadAllLines(ficheiro).Where(Function(l As String) Not l.TrimStart().StartsWith("'"))
        Return Regex.Replace(String.Join(vbLf, linhas), "\s_\s*\n", " ")
    End Function

    <Fact>
    Public Sub TodasAsChavesLidasExistemNosRecursos()
        Dim src As String = PastaSrc()
        Dim textos As Dictionary(Of String, String) = Directory.GetFiles(src, "*.vb").ToDictionary(Function(f As String) Path.GetFileName(f), Function(f As String) LerTexto(f))
        Dim recursos As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim faltas As New List(Of String)

        For Each par As KeyValuePair(Of String, String) In textos
            ' A form spans F_Xxx.vb, F_Xxx.Designer.vb, F_Xxx.2.vb ...: its LoadResLocal is named in one of them.
            Dim forma As String = par.Key.Split("."c)(0)
            Dim mLocal As Match = textos.Where(Function(t As KeyValuePair(Of String, String)) t.Key.Split("."c)(0) = forma) _
                .Select(Function(t As KeyValuePair(Of String, String)) Regex.Match(t.Value, "ResourceManager\(""KilometerPPC\.(\w+)""")) _
                .FirstOrDefault(Function(m As Match) m.Success)

            For Each chamada As Match In Regex.Matches(par.Value, "\b(LoadResGlobal|LoadResGeral|LoadResLocal)\.GetString\(([^()]*(?:\([^()]*\)[^()]*)*)\)")
                Dim ficheiro As String
                Select Case chamada.Groups(1).Value
                    Case "LoadResGlobal" : ficheiro = "ResGlobal"
                    Case "LoadResGeral" : ficheiro = "ResGeral"
                    Case Else
                        If mLocal Is Nothing Then
                            faltas.Add(par.Key & ": LoadResLocal used but no ResourceManager(""KilometerPPC..."") in " & forma)
                            Continue For
                        End If
                        ficheiro = mLocal.Groups(1).Value
                End Select

                Dim arg As String = chamada.Groups(2).Value.Trim()
                Dim comLingua As Match = Regex.Match(arg, "^(?:M_Principal\.)?AppIdioma\s*[&+]\s*""(\w+)""$")
                Dim literal As Match = Regex.Match(arg, "^""(\w+)""$")
                Dim prefixo As Match = Regex.Match(arg, "^((?:M_Principal\.)?AppIdioma\s*[&+]\s*)?""(\w+)""\s*[&+]")
                Dim chaves As New List(Of String)
                Dim porPrefixo As Boolean = False

                If comLingua.Success Then
                    chaves.AddRange(Idiomas.Select(Function(l As String) l & comLingua.Groups(1).Value))
                ElseIf literal.Success Then
                    chaves.Add(literal.Groups(1).Value)
                ElseIf prefixo.Success Then
                    ' Computed key: expand the known ones, else ask for at least one key with that start.
                    Dim inicio As String = prefixo.Groups(2).Value
                    Dim linguas As String() = If(prefixo.Groups(1).Success, Idiomas, New String() {""})
                    porPrefixo = Not Calculadas.ContainsKey(inicio)
                    For Each l As String In linguas
                        If porPrefixo Then
                            chaves.Add(l & inicio)
                        Else
                            chaves.AddRange(Calculadas(inicio).Select(Function(s As String) l & inicio & s))
                        End If
                    Next
                Else
                    Continue For ' a key held in a variable: nothing to check here
                End If

                If Not recursos.ContainsKey(ficheiro) Then
                    Dim caminho As String = Path.Combine(src, ficheiro & ".resx")
                    recursos(ficheiro) = If(File.Exists(caminho),
                        New HashSet(Of String)(XDocument.Load(caminho).Root.Elements("data").Select(Function(d As XElement) d.Attribute("name").Value)),
                        New HashSet(Of String))
                End If

                For Each chave As String In chaves
                    Dim existe As Boolean = If(porPrefixo, recursos(ficheiro).Any(Function(k As String) k.StartsWith(chave)), recursos(ficheiro).Contains(chave))
                    If Not existe Then faltas.Add(ficheiro & ".resx: " & chave & If(porPrefixo, "*", "") & " (read in " & par.Key & ")")
                Next
            Next
        Next

        faltas = faltas.Distinct().OrderBy(Function(s As String) s).ToList()
        Assert.True(faltas.Count = 0, "Resource keys missing:" & vbLf & String.Join(vbLf, faltas))
    End Sub

End Class
