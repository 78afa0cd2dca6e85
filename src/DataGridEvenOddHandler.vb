' Pinta as linhas pares e ímpares de uma DataGrid com cores diferentes
Public Class DataGridEvenOddHandler
    Private WithEvents Grid As DataGrid
    Private WithEvents ColunasTabela As DataColumnCollection
    Private m_EvenTextColor As Color

    Public Sub New(ByVal dGrid As DataGrid)
        Grid = dGrid
        ' Sem janela, a DataGrid do Mono não conta as linhas carregadas enquanto o painel está escondido
        Dim Janela As IntPtr = Grid.Handle
        ' A grelha do Pocket PC não ordena pelos cabeçalhos: os ecrãs lêem a linha i da grelha na linha i da sua tabela
        Grid.AllowSorting = False
        m_EvenTextColor = Grid.ForeColor
    End Sub

    Public Property EvenRowColor() As Color
        Get
            Return Grid.BackColor
        End Get
        Set(ByVal Value As Color)
            Grid.BackColor = Value
        End Set
    End Property

    Public Property OddRowColor() As Color
        Get
            Return Grid.AlternatingBackColor
        End Get
        Set(ByVal Value As Color)
            Grid.AlternatingBackColor = Value
        End Set
    End Property

    Public Property EvenRowTextColor() As Color
        Get
            Return m_EvenTextColor
        End Get
        Set(ByVal Value As Color)
            m_EvenTextColor = Value
            AplicarColunas()
        End Set
    End Property

    Private Sub Grid_DataSourceChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Grid.DataSourceChanged
        AplicarColunas()
    End Sub

    ' Os ecrãs ligam a grelha à tabela antes de a encher: as colunas que chegam depois refazem o estilo
    Private Sub ColunasTabela_CollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs) Handles ColunasTabela.CollectionChanged
        Grid.TableStyles.Clear()
        AplicarColunas()
    End Sub

    ' As colunas de texto passam a ser EvenOddColumn, que escolhe a cor do texto pela linha
    Private Sub AplicarColunas()
        Dim Tabela As DataTable = TryCast(Grid.DataSource, DataTable)
        If Tabela Is Nothing AndAlso TypeOf Grid.DataSource Is DataView Then Tabela = CType(Grid.DataSource, DataView).Table
        If Tabela Is Nothing Then Exit Sub
        ColunasTabela = Tabela.Columns
        Dim Estilo As DataGridTableStyle = Grid.TableStyles(Tabela.TableName)
        If Estilo Is Nothing Then
            Estilo = New DataGridTableStyle
            Estilo.MappingName = Tabela.TableName
            For Each Coluna As DataColumn In Tabela.Columns
                Dim Nova As New EvenOddColumn(Me)
                Nova.MappingName = Coluna.ColumnName
                Nova.HeaderText = Coluna.ColumnName
                Estilo.GridColumnStyles.Add(Nova)
            Next
            Grid.TableStyles.Add(Estilo)
        Else
            Dim Colunas As New System.Collections.Generic.List(Of DataGridColumnStyle)
            For Each Velha As DataGridColumnStyle In Estilo.GridColumnStyles
                If TypeOf Velha Is DataGridTextBoxColumn AndAlso Not TypeOf Velha Is EvenOddColumn Then
                    Dim Nova As New EvenOddColumn(Me)
                    Nova.MappingName = Velha.MappingName
                    Nova.HeaderText = Velha.HeaderText
                    Nova.Width = Velha.Width
                    Nova.Format = CType(Velha, DataGridTextBoxColumn).Format
                    Colunas.Add(Nova)
                Else
                    Colunas.Add(Velha)
                End If
            Next
            Estilo.GridColumnStyles.Clear()
            Estilo.GridColumnStyles.AddRange(Colunas.ToArray)
        End If
    End Sub

    Private Class EvenOddColumn
        Inherits DataGridTextBoxColumn
        Private Dono As DataGridEvenOddHandler

        Public Sub New(ByVal Handler As DataGridEvenOddHandler)
            Dono = Handler
        End Sub

        Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
            If DataGridTableStyle.DataGrid.IsSelected(rowNum) Then ' a linha escolhida fica com as cores de selecção
                MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
            ElseIf rowNum Mod 2 = 0 Then
                MyBase.Paint(g, bounds, source, rowNum, New SolidBrush(Dono.EvenRowColor), New SolidBrush(Dono.EvenRowTextColor), alignToRight)
            Else
                MyBase.Paint(g, bounds, source, rowNum, New SolidBrush(Dono.OddRowColor), foreBrush, alignToRight)
            End If
        End Sub
    End Class
End Class
