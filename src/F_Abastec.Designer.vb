Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports RenvotiaCF_Objs
Imports RenvotiaCF_Objs.Renvotia_DTPicker

Partial Class F_Abastec
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pic_Grelha As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Form As System.Windows.Forms.PictureBox
    Friend WithEvents pnl_Alteravel As System.Windows.Forms.Panel
    Friend WithEvents txb_Total As System.Windows.Forms.TextBox
    Friend WithEvents txb_CustoLtr As System.Windows.Forms.TextBox
    Friend WithEvents chk_Cheio As System.Windows.Forms.CheckBox
    Friend WithEvents txb_NKm As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Km As System.Windows.Forms.Label
    Friend WithEvents pnl_Grelha As System.Windows.Forms.Panel
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents dGrid As System.Windows.Forms.DataGrid
    Friend WithEvents cMenu_Grid As System.Windows.Forms.ContextMenu
    Friend WithEvents mnu_Mostrar As System.Windows.Forms.MenuItem
    Friend WithEvents lbl_Veic As System.Windows.Forms.Label
    Friend WithEvents lbl_Total As System.Windows.Forms.Label
    Friend WithEvents lbl_Data As System.Windows.Forms.Label
    Friend WithEvents lbl_Quant As System.Windows.Forms.Label
    Friend WithEvents lbl_Custo As System.Windows.Forms.Label
    Friend WithEvents lbl_Combust As System.Windows.Forms.Label
    Friend WithEvents txb_Quantidade As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents bt_First As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Prev As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Next As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Last As System.Windows.Forms.ToolBarButton
    Friend WithEvents chk_Data As System.Windows.Forms.CheckBox
    Friend WithEvents bt_Sep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_New As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Save As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Delete As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Sep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lbl_Odom As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents lbl_Litros As System.Windows.Forms.Label
    Friend WithEvents lbl_TotalReg As System.Windows.Forms.Label
    Friend WithEvents lbl_Veiculo As System.Windows.Forms.Label
    Friend WithEvents lbl_DataIni As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmb_Veiculo As System.Windows.Forms.ComboBox
    Friend WithEvents pic_SearchMode As System.Windows.Forms.PictureBox
    Friend WithEvents cmb_Combustivel As System.Windows.Forms.ComboBox
    Friend WithEvents bt_Cancelar As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Ajuda As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Ok As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Cancel As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Pesquisar As System.Windows.Forms.ToolBarButton

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Abastec))
        Me.pic_Grelha = New System.Windows.Forms.PictureBox
        Me.pic_Form = New System.Windows.Forms.PictureBox
        Me.lbl_Veic = New System.Windows.Forms.Label
        Me.pnl_Alteravel = New System.Windows.Forms.Panel
        Me.chk_Data = New System.Windows.Forms.CheckBox
        Me.cmb_Combustivel = New System.Windows.Forms.ComboBox
        Me.lbl_Combust = New System.Windows.Forms.Label
        Me.lbl_DataIni = New System.Windows.Forms.Label
        Me.lbl_Litros = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lbl_Odom = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.txb_Quantidade = New System.Windows.Forms.TextBox
        Me.lbl_Data = New System.Windows.Forms.Label
        Me.lbl_Quant = New System.Windows.Forms.Label
        Me.chk_Cheio = New System.Windows.Forms.CheckBox
        Me.txb_NKm = New System.Windows.Forms.TextBox
        Me.lbl_Km = New System.Windows.Forms.Label
        Me.txb_CustoLtr = New System.Windows.Forms.TextBox
        Me.lbl_Custo = New System.Windows.Forms.Label
        Me.txb_Total = New System.Windows.Forms.TextBox
        Me.lbl_Total = New System.Windows.Forms.Label
        Me.lbl_TotalReg = New System.Windows.Forms.Label
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.pnl_Grelha = New System.Windows.Forms.Panel
        Me.dGrid = New System.Windows.Forms.DataGrid
        Me.cMenu_Grid = New System.Windows.Forms.ContextMenu
        Me.mnu_Mostrar = New System.Windows.Forms.MenuItem
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.bt_First = New System.Windows.Forms.ToolBarButton
        Me.bt_Prev = New System.Windows.Forms.ToolBarButton
        Me.bt_Next = New System.Windows.Forms.ToolBarButton
        Me.bt_Last = New System.Windows.Forms.ToolBarButton
        Me.bt_Sep1 = New System.Windows.Forms.ToolBarButton
        Me.bt_Pesquisar = New System.Windows.Forms.ToolBarButton
        Me.bt_Ok = New System.Windows.Forms.ToolBarButton
        Me.bt_Cancel = New System.Windows.Forms.ToolBarButton
        Me.bt_New = New System.Windows.Forms.ToolBarButton
        Me.bt_Save = New System.Windows.Forms.ToolBarButton
        Me.bt_Delete = New System.Windows.Forms.ToolBarButton
        Me.bt_Cancelar = New System.Windows.Forms.ToolBarButton
        Me.bt_Sep2 = New System.Windows.Forms.ToolBarButton
        Me.bt_Ajuda = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.lbl_Veiculo = New System.Windows.Forms.Label
        Me.cmb_Veiculo = New System.Windows.Forms.ComboBox
        Me.pic_SearchMode = New System.Windows.Forms.PictureBox
        '
        'pic_Grelha
        '
        Me.pic_Grelha.Image = CType(resources.GetObject("pic_Grelha.Image"), System.Drawing.Image)
        Me.pic_Grelha.Location = New System.Drawing.Point(214, 2)
        Me.pic_Grelha.Size = New System.Drawing.Size(20, 18)
        Me.pic_Grelha.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'pic_Form
        '
        Me.pic_Form.Image = CType(resources.GetObject("pic_Form.Image"), System.Drawing.Image)
        Me.pic_Form.Location = New System.Drawing.Point(214, 2)
        Me.pic_Form.Size = New System.Drawing.Size(20, 18)
        Me.pic_Form.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pic_Form.Visible = False
        '
        'lbl_Veic
        '
        Me.lbl_Veic.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veic.Location = New System.Drawing.Point(15, 3)
        Me.lbl_Veic.Size = New System.Drawing.Size(64, 16)
        Me.lbl_Veic.Text = "Veículo:"
        Me.lbl_Veic.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pnl_Alteravel
        '
        Me.pnl_Alteravel.BackColor = System.Drawing.Color.White
        Me.pnl_Alteravel.Controls.Add(Me.chk_Data)
        Me.pnl_Alteravel.Controls.Add(Me.cmb_Combustivel)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Combust)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_DataIni)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Litros)
        Me.pnl_Alteravel.Controls.Add(Me.Label6)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Odom)
        Me.pnl_Alteravel.Controls.Add(Me.label2)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Quantidade)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Data)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Quant)
        Me.pnl_Alteravel.Controls.Add(Me.chk_Cheio)
        Me.pnl_Alteravel.Controls.Add(Me.txb_NKm)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Km)
        Me.pnl_Alteravel.Controls.Add(Me.txb_CustoLtr)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Custo)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Total)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Total)
        Me.pnl_Alteravel.Location = New System.Drawing.Point(0, 41)
        Me.pnl_Alteravel.Size = New System.Drawing.Size(234, 223)
        '
        'chk_Data
        '
        Me.chk_Data.Checked = True
        Me.chk_Data.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Data.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Data.Location = New System.Drawing.Point(168, 4)
        Me.chk_Data.Size = New System.Drawing.Size(64, 18)
        Me.chk_Data.Text = "s/ data"
        Me.chk_Data.Visible = False
        '
        'cmb_Combustivel
        '
        Me.cmb_Combustivel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Combustivel.Location = New System.Drawing.Point(81, 26)
        Me.cmb_Combustivel.Size = New System.Drawing.Size(114, 23)
        '
        'lbl_Combust
        '
        Me.lbl_Combust.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Combust.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Combust.Location = New System.Drawing.Point(-3, 29)
        Me.lbl_Combust.Size = New System.Drawing.Size(81, 16)
        Me.lbl_Combust.Text = "Combustibile:"
        Me.lbl_Combust.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_DataIni
        '
        Me.lbl_DataIni.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbl_DataIni.Location = New System.Drawing.Point(81, 3)
        Me.lbl_DataIni.Size = New System.Drawing.Size(84, 20)
        '
        'lbl_Litros
        '
        Me.lbl_Litros.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Litros.Location = New System.Drawing.Point(135, 79)
        Me.lbl_Litros.Size = New System.Drawing.Size(20, 14)
        Me.lbl_Litros.Text = "€"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label6.Location = New System.Drawing.Point(135, 103)
        Me.Label6.Size = New System.Drawing.Size(15, 14)
        Me.Label6.Text = "€"
        '
        'lbl_Odom
        '
        Me.lbl_Odom.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Odom.Location = New System.Drawing.Point(151, 55)
        Me.lbl_Odom.Size = New System.Drawing.Size(40, 15)
        Me.lbl_Odom.Text = "Km"
        '
        'label2
        '
        Me.label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.label2.Location = New System.Drawing.Point(167, 127)
        Me.label2.Size = New System.Drawing.Size(29, 14)
        Me.label2.Text = "€"
        '
        'txb_Quantidade
        '
        Me.txb_Quantidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Quantidade.Location = New System.Drawing.Point(81, 76)
        Me.txb_Quantidade.MaxLength = 5
        Me.txb_Quantidade.Size = New System.Drawing.Size(53, 21)
        Me.txb_Quantidade.Text = ""
        Me.txb_Quantidade.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Data
        '
        Me.lbl_Data.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Data.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Data.Location = New System.Drawing.Point(30, 6)
        Me.lbl_Data.Size = New System.Drawing.Size(48, 15)
        Me.lbl_Data.Text = "Data:"
        Me.lbl_Data.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Quant
        '
        Me.lbl_Quant.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Quant.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Quant.Location = New System.Drawing.Point(-18, 79)
        Me.lbl_Quant.Size = New System.Drawing.Size(96, 15)
        Me.lbl_Quant.Text = "Cantidad:"
        Me.lbl_Quant.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chk_Cheio
        '
        Me.chk_Cheio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Cheio.Location = New System.Drawing.Point(81, 148)
        Me.chk_Cheio.Size = New System.Drawing.Size(87, 18)
        Me.chk_Cheio.Text = " Dep. Cheio"
        '
        'txb_NKm
        '
        Me.txb_NKm.BackColor = System.Drawing.SystemColors.Window
        Me.txb_NKm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_NKm.Location = New System.Drawing.Point(81, 52)
        Me.txb_NKm.MaxLength = 7
        Me.txb_NKm.Size = New System.Drawing.Size(66, 21)
        Me.txb_NKm.Text = ""
        Me.txb_NKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Km
        '
        Me.lbl_Km.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Km.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Km.Location = New System.Drawing.Point(6, 55)
        Me.lbl_Km.Size = New System.Drawing.Size(72, 15)
        Me.lbl_Km.Text = "Odómetro:"
        Me.lbl_Km.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_CustoLtr
        '
        Me.txb_CustoLtr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_CustoLtr.Location = New System.Drawing.Point(81, 100)
        Me.txb_CustoLtr.MaxLength = 5
        Me.txb_CustoLtr.Size = New System.Drawing.Size(53, 21)
        Me.txb_CustoLtr.Text = ""
        Me.txb_CustoLtr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Custo
        '
        Me.lbl_Custo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Custo.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Custo.Location = New System.Drawing.Point(6, 103)
        Me.lbl_Custo.Size = New System.Drawing.Size(72, 15)
        Me.lbl_Custo.Text = "Custo (L):"
        Me.lbl_Custo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Total
        '
        Me.txb_Total.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Total.Location = New System.Drawing.Point(81, 124)
        Me.txb_Total.MaxLength = 9
        Me.txb_Total.Size = New System.Drawing.Size(84, 21)
        Me.txb_Total.Text = ""
        Me.txb_Total.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Total
        '
        Me.lbl_Total.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Total.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Total.Location = New System.Drawing.Point(30, 127)
        Me.lbl_Total.Size = New System.Drawing.Size(48, 15)
        Me.lbl_Total.Text = "Total:"
        Me.lbl_Total.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_TotalReg
        '
        Me.lbl_TotalReg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_TotalReg.ForeColor = System.Drawing.Color.Blue
        Me.lbl_TotalReg.Location = New System.Drawing.Point(198, 23)
        Me.lbl_TotalReg.Size = New System.Drawing.Size(37, 16)
        Me.lbl_TotalReg.Text = "99/99"
        Me.lbl_TotalReg.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pnl_Grelha
        '
        Me.pnl_Grelha.Controls.Add(Me.dGrid)
        Me.pnl_Grelha.Location = New System.Drawing.Point(0, 41)
        Me.pnl_Grelha.Size = New System.Drawing.Size(240, 228)
        Me.pnl_Grelha.Visible = False
        '
        'dGrid
        '
        Me.dGrid.ContextMenu = Me.cMenu_Grid
        Me.dGrid.GridLineColor = System.Drawing.SystemColors.HotTrack
        Me.dGrid.HeaderForeColor = System.Drawing.SystemColors.HotTrack
        Me.dGrid.Location = New System.Drawing.Point(2, 2)
        Me.dGrid.Size = New System.Drawing.Size(234, 218)
        Me.dGrid.Text = MainTable
        '
        'cMenu_Grid
        '
        Me.cMenu_Grid.MenuItems.Add(Me.mnu_Mostrar)
        '
        'mnu_Mostrar
        '
        Me.mnu_Mostrar.Text = "Mostrar"
        '
        'ImageList1
        '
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
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource10"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lbl_Veiculo
        '
        Me.lbl_Veiculo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veiculo.Location = New System.Drawing.Point(0, 23)
        Me.lbl_Veiculo.Size = New System.Drawing.Size(193, 16)
        Me.lbl_Veiculo.Text = "carro"
        Me.lbl_Veiculo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmb_Veiculo
        '
        Me.cmb_Veiculo.Location = New System.Drawing.Point(81, 1)
        Me.cmb_Veiculo.Size = New System.Drawing.Size(102, 21)
        '
        'pic_SearchMode
        '
        Me.pic_SearchMode.Image = CType(resources.GetObject("pic_SearchMode.Image"), System.Drawing.Image)
        Me.pic_SearchMode.Location = New System.Drawing.Point(188, 2)
        Me.pic_SearchMode.Size = New System.Drawing.Size(20, 18)
        Me.pic_SearchMode.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pic_SearchMode.Visible = False
        '
        'F_Abastec
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 300)
        Me.Controls.Add(Me.pic_SearchMode)
        Me.Controls.Add(Me.cmb_Veiculo)
        Me.Controls.Add(Me.lbl_Veiculo)
        Me.Controls.Add(Me.lbl_Veic)
        Me.Controls.Add(Me.lbl_TotalReg)
        Me.Controls.Add(Me.pnl_Alteravel)
        Me.Controls.Add(Me.pnl_Grelha)
        Me.Controls.Add(Me.pic_Grelha)
        Me.Controls.Add(Me.pic_Form)
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.ToolBar1)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = MainTable
    End Sub

#End Region

#Region " Substituição DateTimePicker "

    Dim WithEvents dtp_Data As Q_DateTimePicker

#End Region

End Class
