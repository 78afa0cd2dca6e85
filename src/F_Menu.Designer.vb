Partial Public Class F_Menu

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents mnu_Ajuda As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Sincroniz As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Registo As System.Windows.Forms.MenuItem
    Friend WithEvents pic_Fundo As System.Windows.Forms.PictureBox
    Friend WithEvents mnu_Sair As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Idioma As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_OnLine As System.Windows.Forms.MenuItem
    Friend WithEvents tmr_Final As System.Windows.Forms.Timer
    Friend WithEvents tmrInicio As System.Windows.Forms.Timer
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Menu As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Abastec As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Desloc As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Revisoes As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Veiculos As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Div As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Estatisticas As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Export As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Config As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_Utils As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Menu))
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.mnu_Menu = New System.Windows.Forms.MenuItem()
        Me.mnu_Abastec = New System.Windows.Forms.MenuItem()
        Me.mnu_Desloc = New System.Windows.Forms.MenuItem()
        Me.mnu_Revisoes = New System.Windows.Forms.MenuItem()
        Me.mnu_Veiculos = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnu_Div = New System.Windows.Forms.MenuItem()
        Me.mnu_Config = New System.Windows.Forms.MenuItem()
        Me.mnu_Estatisticas = New System.Windows.Forms.MenuItem()
        Me.mnu_Export = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnu_Sair = New System.Windows.Forms.MenuItem()
        Me.mnu_Utils = New System.Windows.Forms.MenuItem()
        Me.mnu_OnLine = New System.Windows.Forms.MenuItem()
        Me.mnu_Sincroniz = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnu_Idioma = New System.Windows.Forms.MenuItem()
        Me.mnu_Registo = New System.Windows.Forms.MenuItem()
        Me.mnu_Ajuda = New System.Windows.Forms.MenuItem()
        Me.pic_Fundo = New System.Windows.Forms.PictureBox()
        Me.tmrInicio = New System.Windows.Forms.Timer()
        Me.tmr_Final = New System.Windows.Forms.Timer()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.mnu_Menu)
        Me.MainMenu.MenuItems.Add(Me.mnu_Utils)
        Me.MainMenu.MenuItems.Add(Me.mnu_Ajuda)
        '
        'mnu_Menu
        '
        Me.mnu_Menu.MenuItems.Add(Me.mnu_Abastec)
        Me.mnu_Menu.MenuItems.Add(Me.mnu_Desloc)
        Me.mnu_Menu.MenuItems.Add(Me.mnu_Revisoes)
        Me.mnu_Menu.MenuItems.Add(Me.mnu_Veiculos)
        Me.mnu_Menu.MenuItems.Add(Me.MenuItem6)
        Me.mnu_Menu.MenuItems.Add(Me.mnu_Div)
        Me.mnu_Menu.MenuItems.Add(Me.MenuItem1)
        Me.mnu_Menu.MenuItems.Add(Me.mnu_Sair)
        Me.mnu_Menu.Text = "Menu"
        '
        'mnu_Abastec
        '
        Me.mnu_Abastec.Text = "Abastecimentos"
        '
        'mnu_Desloc
        '
        Me.mnu_Desloc.Text = "Deslocações"
        '
        'mnu_Revisoes
        '
        Me.mnu_Revisoes.Text = "Revisões"
        '
        'mnu_Veiculos
        '
        Me.mnu_Veiculos.Text = "Veículos"
        '
        'MenuItem6
        '
        Me.MenuItem6.Text = "-"
        '
        'mnu_Div
        '
        Me.mnu_Div.MenuItems.Add(Me.mnu_Config)
        Me.mnu_Div.MenuItems.Add(Me.mnu_Estatisticas)
        Me.mnu_Div.MenuItems.Add(Me.mnu_Export)
        Me.mnu_Div.Text = "Diversos"
        '
        'mnu_Config
        '
        Me.mnu_Config.Text = "Configurações"
        '
        'mnu_Estatisticas
        '
        Me.mnu_Estatisticas.Text = "Estatísticas"
        '
        'mnu_Export
        '
        Me.mnu_Export.Text = "Exportação"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnu_Sair
        '
        Me.mnu_Sair.Text = "Sair"
        '
        'mnu_Utils
        '
        Me.mnu_Utils.MenuItems.Add(Me.mnu_OnLine)
        Me.mnu_Utils.MenuItems.Add(Me.mnu_Sincroniz)
        Me.mnu_Utils.MenuItems.Add(Me.MenuItem3)
        Me.mnu_Utils.MenuItems.Add(Me.mnu_Idioma)
        Me.mnu_Utils.MenuItems.Add(Me.mnu_Registo)
        Me.mnu_Utils.Text = "Utilitários"
        '
        'mnu_OnLine
        '
        Me.mnu_OnLine.Enabled = True
        Me.mnu_OnLine.Text = "Actualização On-line"
        '
        'mnu_Sincroniz
        '
        Me.mnu_Sincroniz.Text = "Sincronização"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'mnu_Idioma
        '
        Me.mnu_Idioma.Text = "Idioma"
        '
        'mnu_Registo
        '
        Me.mnu_Registo.Text = "Registo"
        '
        'mnu_Ajuda
        '
        Me.mnu_Ajuda.Text = "Ajuda"
        '
        'pic_Fundo
        '
        Me.pic_Fundo.Image = CType(resources.GetObject("pic_Fundo.Image"), System.Drawing.Image)
        Me.pic_Fundo.Size = New System.Drawing.Size(240, 320)
        '
        'tmrInicio
        '
        Me.tmrInicio.Interval = 4000
        '
        'tmr_Final
        '
        Me.tmr_Final.Interval = 4000
        '
        'F_Menu
        '
        Me.BackColor = System.Drawing.Color.BurlyWood
        Me.ClientSize = New System.Drawing.Size(234, 272)
        Me.Controls.Add(Me.pic_Fundo)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu
        Me.MinimizeBox = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized

    End Sub

End Class
