Partial Class F_Despesas
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents bt_First As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Prev As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Next As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Last As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Empty1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Sep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_New As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Save As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Delete As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Cancel As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Empty2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Sep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Up As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Down As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents cMenu_Grid As System.Windows.Forms.ContextMenu
    Friend WithEvents mnu_Mostrar As System.Windows.Forms.MenuItem
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lbl_TotalReg As System.Windows.Forms.Label
    Friend WithEvents lbl_Deslocacao As System.Windows.Forms.Label
    Friend WithEvents pic_Grelha As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Form As System.Windows.Forms.PictureBox
    Friend WithEvents pnl_Alteravel As System.Windows.Forms.Panel
    Friend WithEvents lbl_DataIni As System.Windows.Forms.Label
    Friend WithEvents lbl_Data As System.Windows.Forms.Label
    Friend WithEvents txb_Custo As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Custo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnl_Grelha As System.Windows.Forms.Panel
    Friend WithEvents dGrid As System.Windows.Forms.DataGrid
    Friend WithEvents lbl_Descricao As System.Windows.Forms.Label
    Friend WithEvents lbl_Tipo As System.Windows.Forms.Label
    Friend WithEvents txb_Descricao As System.Windows.Forms.TextBox
    Friend WithEvents cmb_Tipo As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Despesas))
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.bt_First = New System.Windows.Forms.ToolBarButton
        Me.bt_Prev = New System.Windows.Forms.ToolBarButton
        Me.bt_Next = New System.Windows.Forms.ToolBarButton
        Me.bt_Last = New System.Windows.Forms.ToolBarButton
        Me.bt_Empty1 = New System.Windows.Forms.ToolBarButton
        Me.bt_Sep1 = New System.Windows.Forms.ToolBarButton
        Me.bt_New = New System.Windows.Forms.ToolBarButton
        Me.bt_Save = New System.Windows.Forms.ToolBarButton
        Me.bt_Delete = New System.Windows.Forms.ToolBarButton
        Me.bt_Cancel = New System.Windows.Forms.ToolBarButton
        Me.bt_Empty2 = New System.Windows.Forms.ToolBarButton
        Me.bt_Sep2 = New System.Windows.Forms.ToolBarButton
        Me.bt_Up = New System.Windows.Forms.ToolBarButton
        Me.bt_Down = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.cMenu_Grid = New System.Windows.Forms.ContextMenu
        Me.mnu_Mostrar = New System.Windows.Forms.MenuItem
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.lbl_TotalReg = New System.Windows.Forms.Label
        Me.lbl_Deslocacao = New System.Windows.Forms.Label
        Me.pic_Grelha = New System.Windows.Forms.PictureBox
        Me.pic_Form = New System.Windows.Forms.PictureBox
        Me.pnl_Alteravel = New System.Windows.Forms.Panel
        Me.lbl_Tipo = New System.Windows.Forms.Label
        Me.cmb_Tipo = New System.Windows.Forms.ComboBox
        Me.lbl_DataIni = New System.Windows.Forms.Label
        Me.txb_Descricao = New System.Windows.Forms.TextBox
        Me.lbl_Data = New System.Windows.Forms.Label
        Me.lbl_Descricao = New System.Windows.Forms.Label
        Me.txb_Custo = New System.Windows.Forms.TextBox
        Me.lbl_Custo = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnl_Grelha = New System.Windows.Forms.Panel
        Me.dGrid = New System.Windows.Forms.DataGrid
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource9"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.cMenu_Grid.MenuItems.Add(Me.mnu_Mostrar)
        Me.mnu_Mostrar.Text = "Mostrar"
        Me.lbl_TotalReg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_TotalReg.ForeColor = System.Drawing.Color.Blue
        Me.lbl_TotalReg.Location = New System.Drawing.Point(196, 24)
        Me.lbl_TotalReg.Size = New System.Drawing.Size(37, 16)
        Me.lbl_TotalReg.Text = "99/99"
        Me.lbl_TotalReg.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbl_Deslocacao.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Deslocacao.Location = New System.Drawing.Point(5, 1)
        Me.lbl_Deslocacao.Size = New System.Drawing.Size(199, 38)
        Me.lbl_Deslocacao.Text = "Despesas da Deslocação «?????» em 12/12/2003"
        Me.pic_Grelha.Image = CType(resources.GetObject("pic_Grelha.Image"), System.Drawing.Image)
        Me.pic_Grelha.Location = New System.Drawing.Point(213, 4)
        Me.pic_Grelha.Size = New System.Drawing.Size(20, 18)
        Me.pic_Grelha.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pic_Form.Image = CType(resources.GetObject("pic_Form.Image"), System.Drawing.Image)
        Me.pic_Form.Location = New System.Drawing.Point(213, 4)
        Me.pic_Form.Size = New System.Drawing.Size(20, 20)
        Me.pic_Form.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pic_Form.Visible = False
        Me.pnl_Alteravel.BackColor = System.Drawing.Color.White
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Tipo)
        Me.pnl_Alteravel.Controls.Add(Me.cmb_Tipo)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_DataIni)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Descricao)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Data)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Descricao)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Custo)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Custo)
        Me.pnl_Alteravel.Controls.Add(Me.Label1)
        Me.pnl_Alteravel.Location = New System.Drawing.Point(-1, 43)
        Me.pnl_Alteravel.Size = New System.Drawing.Size(240, 232)
        Me.lbl_Tipo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Tipo.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Tipo.Location = New System.Drawing.Point(-6, 33)
        Me.lbl_Tipo.Size = New System.Drawing.Size(75, 16)
        Me.lbl_Tipo.Text = "Tipo:"
        Me.lbl_Tipo.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.cmb_Tipo.Location = New System.Drawing.Point(70, 31)
        Me.cmb_Tipo.Size = New System.Drawing.Size(129, 21)
        Me.lbl_DataIni.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbl_DataIni.Location = New System.Drawing.Point(70, 2)
        Me.lbl_DataIni.Size = New System.Drawing.Size(83, 20)
        Me.txb_Descricao.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Descricao.Location = New System.Drawing.Point(70, 91)
        Me.txb_Descricao.MaxLength = 50
        Me.txb_Descricao.Multiline = True
        Me.txb_Descricao.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txb_Descricao.Size = New System.Drawing.Size(165, 50)
        Me.txb_Descricao.Text = ""
        Me.lbl_Data.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Data.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Data.Location = New System.Drawing.Point(7, 5)
        Me.lbl_Data.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Data.Text = "Data:"
        Me.lbl_Data.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbl_Descricao.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Descricao.Location = New System.Drawing.Point(1, 91)
        Me.lbl_Descricao.Size = New System.Drawing.Size(68, 15)
        Me.lbl_Descricao.Text = "Descrição:"
        Me.lbl_Descricao.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.txb_Custo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Custo.Location = New System.Drawing.Point(70, 61)
        Me.txb_Custo.MaxLength = 12
        Me.txb_Custo.Size = New System.Drawing.Size(79, 21)
        Me.txb_Custo.Text = ""
        Me.txb_Custo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.lbl_Custo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Custo.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Custo.Location = New System.Drawing.Point(5, 64)
        Me.lbl_Custo.Size = New System.Drawing.Size(64, 15)
        Me.lbl_Custo.Text = "Custo:"
        Me.lbl_Custo.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(152, 64)
        Me.Label1.Size = New System.Drawing.Size(19, 15)
        Me.Label1.Text = "€"
        Me.pnl_Grelha.Controls.Add(Me.dGrid)
        Me.pnl_Grelha.Location = New System.Drawing.Point(0, 43)
        Me.pnl_Grelha.Size = New System.Drawing.Size(240, 245)
        Me.pnl_Grelha.Visible = False
        Me.dGrid.ContextMenu = Me.cMenu_Grid
        Me.dGrid.GridLineColor = System.Drawing.SystemColors.HotTrack
        Me.dGrid.HeaderForeColor = System.Drawing.SystemColors.HotTrack
        Me.dGrid.Location = New System.Drawing.Point(2, 2)
        Me.dGrid.Size = New System.Drawing.Size(236, 220)
        Me.dGrid.Text = "Abastecimentos"
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 316)
        Me.Controls.Add(Me.lbl_TotalReg)
        Me.Controls.Add(Me.lbl_Deslocacao)
        Me.Controls.Add(Me.pnl_Alteravel)
        Me.Controls.Add(Me.pnl_Grelha)
        Me.Controls.Add(Me.pic_Grelha)
        Me.Controls.Add(Me.pic_Form)
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.ToolBar1)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = MainTable

    End Sub

End Class
