Partial Public Class F_Config
    Inherits System.Windows.Forms.Form

    'Dispose é substituído para limpar a lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: O seguinte procedimento é requerido pelo Windows Form Designer
    'Pode ser modificado utilizando o Windows Form Designer.  
    'Não o modifique utilizando o editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Config))
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.tab_Convers = New System.Windows.Forms.TabPage()
        Me.cMenu_Outros = New System.Windows.Forms.ContextMenu()
        Me.lbl_Quant = New System.Windows.Forms.Label()
        Me.lbl_Distancia = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.rb_Litros = New System.Windows.Forms.RadioButton()
        Me.rb_Galoes = New System.Windows.Forms.RadioButton()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.rb_Milhas = New System.Windows.Forms.RadioButton()
        Me.rb_Km = New System.Windows.Forms.RadioButton()
        Me.lbl_Conversoes = New System.Windows.Forms.Label()
        Me.txb_GPL = New System.Windows.Forms.TextBox()
        Me.lbl_GPL = New System.Windows.Forms.Label()
        Me.lbl_PrecoL = New System.Windows.Forms.Label()
        Me.txb_Gasoleo = New System.Windows.Forms.TextBox()
        Me.txb_98 = New System.Windows.Forms.TextBox()
        Me.txb_95 = New System.Windows.Forms.TextBox()
        Me.txb_Super = New System.Windows.Forms.TextBox()
        Me.lbl_Gasoleo = New System.Windows.Forms.Label()
        Me.lbl_98 = New System.Windows.Forms.Label()
        Me.lbl_95 = New System.Windows.Forms.Label()
        Me.lbl_Super = New System.Windows.Forms.Label()
        Me.lbl_Combustiveis = New System.Windows.Forms.Label()
        Me.tab_Interv = New System.Windows.Forms.TabPage()
        Me.cMenu_Interv = New System.Windows.Forms.ContextMenu()
        Me.lbl_TotalReg = New System.Windows.Forms.Label()
        Me.lbl_TiposIntervencao = New System.Windows.Forms.Label()
        Me.lst_Intervencao = New System.Windows.Forms.ListBox()
        Me.txb_Interv = New System.Windows.Forms.TextBox()
        Me.ToolBar1 = New System.Windows.Forms.ToolBar()
        Me.bt_New = New System.Windows.Forms.ToolBarButton()
        Me.bt_Save = New System.Windows.Forms.ToolBarButton()
        Me.bt_Delete = New System.Windows.Forms.ToolBarButton()
        Me.bt_Cancel = New System.Windows.Forms.ToolBarButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.tab_Convers)
        Me.Tabs.Controls.Add(Me.tab_Interv)
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(240, 270)
        '
        'tab_Convers
        '
        Me.tab_Convers.ContextMenu = Me.cMenu_Outros
        Me.tab_Convers.Controls.Add(Me.lbl_Quant)
        Me.tab_Convers.Controls.Add(Me.lbl_Distancia)
        Me.tab_Convers.Controls.Add(Me.Panel3)
        Me.tab_Convers.Controls.Add(Me.Panel4)
        Me.tab_Convers.Controls.Add(Me.lbl_Conversoes)
        Me.tab_Convers.Controls.Add(Me.txb_GPL)
        Me.tab_Convers.Controls.Add(Me.lbl_GPL)
        Me.tab_Convers.Controls.Add(Me.lbl_PrecoL)
        Me.tab_Convers.Controls.Add(Me.txb_Gasoleo)
        Me.tab_Convers.Controls.Add(Me.txb_98)
        Me.tab_Convers.Controls.Add(Me.txb_95)
        Me.tab_Convers.Controls.Add(Me.txb_Super)
        Me.tab_Convers.Controls.Add(Me.lbl_Gasoleo)
        Me.tab_Convers.Controls.Add(Me.lbl_98)
        Me.tab_Convers.Controls.Add(Me.lbl_95)
        Me.tab_Convers.Controls.Add(Me.lbl_Super)
        Me.tab_Convers.Controls.Add(Me.lbl_Combustiveis)
        Me.tab_Convers.Location = New System.Drawing.Point(4, 4)
        Me.tab_Convers.Size = New System.Drawing.Size(232, 244)
        Me.tab_Convers.Text = "Conversões"
        '
        'lbl_Quant
        '
        Me.lbl_Quant.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Quant.Location = New System.Drawing.Point(130, 181)
        Me.lbl_Quant.Size = New System.Drawing.Size(80, 14)
        Me.lbl_Quant.Text = "Quantidade:"
        '
        'lbl_Distancia
        '
        Me.lbl_Distancia.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Distancia.Location = New System.Drawing.Point(26, 181)
        Me.lbl_Distancia.Size = New System.Drawing.Size(68, 14)
        Me.lbl_Distancia.Text = "Distância:"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.rb_Litros)
        Me.Panel3.Controls.Add(Me.rb_Galoes)
        Me.Panel3.Location = New System.Drawing.Point(149, 195)
        Me.Panel3.Size = New System.Drawing.Size(74, 42)
        '
        'rb_Litros
        '
        Me.rb_Litros.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.rb_Litros.Location = New System.Drawing.Point(2, 5)
        Me.rb_Litros.Size = New System.Drawing.Size(69, 16)
        Me.rb_Litros.Text = "Litros"
        '
        'rb_Galoes
        '
        Me.rb_Galoes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.rb_Galoes.Location = New System.Drawing.Point(2, 24)
        Me.rb_Galoes.Size = New System.Drawing.Size(69, 16)
        Me.rb_Galoes.Text = "Galões"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.rb_Milhas)
        Me.Panel4.Controls.Add(Me.rb_Km)
        Me.Panel4.Location = New System.Drawing.Point(45, 195)
        Me.Panel4.Size = New System.Drawing.Size(67, 42)
        '
        'rb_Milhas
        '
        Me.rb_Milhas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.rb_Milhas.Location = New System.Drawing.Point(2, 24)
        Me.rb_Milhas.Size = New System.Drawing.Size(54, 16)
        Me.rb_Milhas.Text = "Milhas"
        '
        'rb_Km
        '
        Me.rb_Km.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.rb_Km.Location = New System.Drawing.Point(2, 5)
        Me.rb_Km.Size = New System.Drawing.Size(54, 16)
        Me.rb_Km.Text = "Km"
        '
        'lbl_Conversoes
        '
        Me.lbl_Conversoes.Font = New System.Drawing.Font("Tahoma", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lbl_Conversoes.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lbl_Conversoes.Location = New System.Drawing.Point(10, 157)
        Me.lbl_Conversoes.Size = New System.Drawing.Size(216, 19)
        Me.lbl_Conversoes.Text = "Conversões"
        Me.lbl_Conversoes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txb_GPL
        '
        Me.txb_GPL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_GPL.Location = New System.Drawing.Point(149, 125)
        Me.txb_GPL.MaxLength = 12
        Me.txb_GPL.Size = New System.Drawing.Size(67, 21)
        Me.txb_GPL.Text = ""
        '
        'lbl_GPL
        '
        Me.lbl_GPL.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_GPL.Location = New System.Drawing.Point(130, 110)
        Me.lbl_GPL.Size = New System.Drawing.Size(48, 15)
        Me.lbl_GPL.Text = "GPL:"
        '
        'lbl_PrecoL
        '
        Me.lbl_PrecoL.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Italic)
        Me.lbl_PrecoL.Location = New System.Drawing.Point(146, 39)
        Me.lbl_PrecoL.Size = New System.Drawing.Size(82, 14)
        Me.lbl_PrecoL.Text = "Preço/Litro"
        Me.lbl_PrecoL.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txb_Gasoleo
        '
        Me.txb_Gasoleo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Gasoleo.Location = New System.Drawing.Point(45, 125)
        Me.txb_Gasoleo.MaxLength = 12
        Me.txb_Gasoleo.Size = New System.Drawing.Size(67, 21)
        Me.txb_Gasoleo.Text = ""
        '
        'txb_98
        '
        Me.txb_98.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_98.Location = New System.Drawing.Point(149, 85)
        Me.txb_98.MaxLength = 12
        Me.txb_98.Size = New System.Drawing.Size(67, 21)
        Me.txb_98.Text = ""
        '
        'txb_95
        '
        Me.txb_95.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_95.Location = New System.Drawing.Point(45, 85)
        Me.txb_95.MaxLength = 12
        Me.txb_95.Size = New System.Drawing.Size(67, 21)
        Me.txb_95.Text = ""
        '
        'txb_Super
        '
        Me.txb_Super.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Super.Location = New System.Drawing.Point(45, 45)
        Me.txb_Super.MaxLength = 12
        Me.txb_Super.Size = New System.Drawing.Size(67, 21)
        Me.txb_Super.Text = ""
        '
        'lbl_Gasoleo
        '
        Me.lbl_Gasoleo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Gasoleo.Location = New System.Drawing.Point(26, 110)
        Me.lbl_Gasoleo.Size = New System.Drawing.Size(76, 15)
        Me.lbl_Gasoleo.Text = "Gasóleo:"
        '
        'lbl_98
        '
        Me.lbl_98.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_98.Location = New System.Drawing.Point(131, 67)
        Me.lbl_98.Size = New System.Drawing.Size(99, 15)
        Me.lbl_98.Text = "S/ Chumbo 98:"
        '
        'lbl_95
        '
        Me.lbl_95.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_95.Location = New System.Drawing.Point(26, 67)
        Me.lbl_95.Size = New System.Drawing.Size(100, 15)
        Me.lbl_95.Text = "S/ Chumbo 95:"
        '
        'lbl_Super
        '
        Me.lbl_Super.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Super.Location = New System.Drawing.Point(26, 29)
        Me.lbl_Super.Size = New System.Drawing.Size(108, 15)
        Me.lbl_Super.Text = "Super Aditivada:"
        '
        'lbl_Combustiveis
        '
        Me.lbl_Combustiveis.Font = New System.Drawing.Font("Tahoma", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lbl_Combustiveis.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lbl_Combustiveis.Location = New System.Drawing.Point(7, 2)
        Me.lbl_Combustiveis.Size = New System.Drawing.Size(216, 19)
        Me.lbl_Combustiveis.Text = "Combustíveis"
        Me.lbl_Combustiveis.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tab_Interv
        '
        Me.tab_Interv.ContextMenu = Me.cMenu_Interv
        Me.tab_Interv.Controls.Add(Me.lbl_TotalReg)
        Me.tab_Interv.Controls.Add(Me.lbl_TiposIntervencao)
        Me.tab_Interv.Controls.Add(Me.lst_Intervencao)
        Me.tab_Interv.Controls.Add(Me.txb_Interv)
        Me.tab_Interv.Location = New System.Drawing.Point(4, 4)
        Me.tab_Interv.Size = New System.Drawing.Size(232, 244)
        Me.tab_Interv.Text = "Tipos de Interv."
        '
        'lbl_TotalReg
        '
        Me.lbl_TotalReg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_TotalReg.ForeColor = System.Drawing.Color.Blue
        Me.lbl_TotalReg.Location = New System.Drawing.Point(196, 44)
        Me.lbl_TotalReg.Size = New System.Drawing.Size(33, 16)
        Me.lbl_TotalReg.Text = "99/99"
        Me.lbl_TotalReg.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_TiposIntervencao
        '
        Me.lbl_TiposIntervencao.Font = New System.Drawing.Font("Tahoma", 12.75!, System.Drawing.FontStyle.Bold)
        Me.lbl_TiposIntervencao.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lbl_TiposIntervencao.Location = New System.Drawing.Point(1, 8)
        Me.lbl_TiposIntervencao.Size = New System.Drawing.Size(231, 24)
        Me.lbl_TiposIntervencao.Text = "Tipos de Intervenção"
        Me.lbl_TiposIntervencao.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lst_Intervencao
        '
        Me.lst_Intervencao.Location = New System.Drawing.Point(3, 68)
        Me.lst_Intervencao.Size = New System.Drawing.Size(226, 171)
        '
        'txb_Interv
        '
        Me.txb_Interv.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Interv.Location = New System.Drawing.Point(6, 42)
        Me.txb_Interv.MaxLength = 100
        Me.txb_Interv.Size = New System.Drawing.Size(185, 21)
        Me.txb_Interv.Text = ""
        Me.txb_Interv.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'F_Config
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(240, 300)
        Me.Controls.Add(Me.Tabs)
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.ToolBar1)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Configurações"

    End Sub

    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents tab_Convers As System.Windows.Forms.TabPage
    Friend WithEvents tab_Interv As System.Windows.Forms.TabPage
    Friend WithEvents lst_Intervencao As System.Windows.Forms.ListBox
    Friend WithEvents txb_Interv As System.Windows.Forms.TextBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents txb_GPL As System.Windows.Forms.TextBox
    Friend WithEvents txb_Gasoleo As System.Windows.Forms.TextBox
    Friend WithEvents txb_98 As System.Windows.Forms.TextBox
    Friend WithEvents txb_95 As System.Windows.Forms.TextBox
    Friend WithEvents txb_Super As System.Windows.Forms.TextBox
    Friend WithEvents rb_Litros As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Galoes As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Milhas As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Km As System.Windows.Forms.RadioButton
    Friend WithEvents cMenu_Interv As System.Windows.Forms.ContextMenu
    Friend WithEvents cMenu_Outros As System.Windows.Forms.ContextMenu
    Friend WithEvents lbl_Quant As System.Windows.Forms.Label
    Friend WithEvents lbl_Distancia As System.Windows.Forms.Label
    Friend WithEvents lbl_Conversoes As System.Windows.Forms.Label
    Friend WithEvents lbl_GPL As System.Windows.Forms.Label
    Friend WithEvents lbl_PrecoL As System.Windows.Forms.Label
    Friend WithEvents lbl_Gasoleo As System.Windows.Forms.Label
    Friend WithEvents lbl_98 As System.Windows.Forms.Label
    Friend WithEvents lbl_95 As System.Windows.Forms.Label
    Friend WithEvents lbl_Super As System.Windows.Forms.Label
    Friend WithEvents lbl_Combustiveis As System.Windows.Forms.Label
    Friend WithEvents lbl_TiposIntervencao As System.Windows.Forms.Label
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents bt_New As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Save As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Delete As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Cancel As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lbl_TotalReg As System.Windows.Forms.Label
End Class
