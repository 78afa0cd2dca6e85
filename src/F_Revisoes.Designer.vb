Partial Class F_Revisoes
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
    Friend WithEvents bt_Sep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_New As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Save As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Delete As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Cancelar As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lbl_Veic As System.Windows.Forms.Label
    Friend WithEvents cmb_Veiculo As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Veiculo As System.Windows.Forms.Label
    Friend WithEvents lbl_TotalReg As System.Windows.Forms.Label
    Friend WithEvents pnl_Alteravel As System.Windows.Forms.Panel
    Friend WithEvents lbl_Data As System.Windows.Forms.Label
    Friend WithEvents lbl_DataIni As System.Windows.Forms.Label
    Friend WithEvents lbl_km As System.Windows.Forms.Label
    Friend WithEvents txb_Km As System.Windows.Forms.TextBox
    Friend WithEvents lbl_odom As System.Windows.Forms.Label
    Friend WithEvents lbl_Local As System.Windows.Forms.Label
    Friend WithEvents txb_Local As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Custo As System.Windows.Forms.Label
    Friend WithEvents txb_Custo As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Interv As System.Windows.Forms.Label
    Friend WithEvents lst_Interv As System.Windows.Forms.CheckedListBox
    Friend WithEvents lbl_Obs As System.Windows.Forms.Label
    Friend WithEvents txb_Notas As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Revisoes))
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.bt_First = New System.Windows.Forms.ToolBarButton
        Me.bt_Prev = New System.Windows.Forms.ToolBarButton
        Me.bt_Next = New System.Windows.Forms.ToolBarButton
        Me.bt_Last = New System.Windows.Forms.ToolBarButton
        Me.bt_Sep1 = New System.Windows.Forms.ToolBarButton
        Me.bt_New = New System.Windows.Forms.ToolBarButton
        Me.bt_Save = New System.Windows.Forms.ToolBarButton
        Me.bt_Delete = New System.Windows.Forms.ToolBarButton
        Me.bt_Cancelar = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.lbl_Veic = New System.Windows.Forms.Label
        Me.cmb_Veiculo = New System.Windows.Forms.ComboBox
        Me.lbl_Veiculo = New System.Windows.Forms.Label
        Me.lbl_TotalReg = New System.Windows.Forms.Label
        Me.pnl_Alteravel = New System.Windows.Forms.Panel
        Me.lbl_Data = New System.Windows.Forms.Label
        Me.lbl_DataIni = New System.Windows.Forms.Label
        Me.lbl_km = New System.Windows.Forms.Label
        Me.txb_Km = New System.Windows.Forms.TextBox
        Me.lbl_odom = New System.Windows.Forms.Label
        Me.lbl_Local = New System.Windows.Forms.Label
        Me.txb_Local = New System.Windows.Forms.TextBox
        Me.lbl_Custo = New System.Windows.Forms.Label
        Me.txb_Custo = New System.Windows.Forms.TextBox
        Me.lbl_Interv = New System.Windows.Forms.Label
        Me.lst_Interv = New System.Windows.Forms.CheckedListBox
        Me.lbl_Obs = New System.Windows.Forms.Label
        Me.txb_Notas = New System.Windows.Forms.TextBox
        '
        'ToolBar1
        '
        ' On the Pocket PC the toolbar sits in the menu bar at the foot of the screen.
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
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
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lbl_Veic
        '
        Me.lbl_Veic.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veic.Location = New System.Drawing.Point(1, 5)
        Me.lbl_Veic.Size = New System.Drawing.Size(61, 16)
        Me.lbl_Veic.Text = "Veículo:"
        Me.lbl_Veic.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmb_Veiculo
        '
        Me.cmb_Veiculo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Veiculo.Location = New System.Drawing.Point(63, 3)
        Me.cmb_Veiculo.Size = New System.Drawing.Size(170, 21)
        '
        'lbl_Veiculo
        '
        Me.lbl_Veiculo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veiculo.Location = New System.Drawing.Point(0, 26)
        Me.lbl_Veiculo.Size = New System.Drawing.Size(190, 16)
        Me.lbl_Veiculo.Text = "carro"
        Me.lbl_Veiculo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbl_TotalReg
        '
        Me.lbl_TotalReg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_TotalReg.ForeColor = System.Drawing.Color.Blue
        Me.lbl_TotalReg.Location = New System.Drawing.Point(190, 26)
        Me.lbl_TotalReg.Size = New System.Drawing.Size(43, 16)
        Me.lbl_TotalReg.Text = "99/99"
        Me.lbl_TotalReg.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pnl_Alteravel
        '
        Me.pnl_Alteravel.BackColor = System.Drawing.Color.White
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Data)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_DataIni)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_km)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Km)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_odom)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Local)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Local)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Custo)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Custo)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Interv)
        Me.pnl_Alteravel.Controls.Add(Me.lst_Interv)
        Me.pnl_Alteravel.Controls.Add(Me.lbl_Obs)
        Me.pnl_Alteravel.Controls.Add(Me.txb_Notas)
        Me.pnl_Alteravel.Location = New System.Drawing.Point(0, 44)
        Me.pnl_Alteravel.Size = New System.Drawing.Size(240, 226)
        '
        'lbl_Data
        '
        Me.lbl_Data.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Data.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Data.Location = New System.Drawing.Point(-1, 5)
        Me.lbl_Data.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Data.Text = "Data:"
        Me.lbl_Data.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_DataIni
        '
        Me.lbl_DataIni.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbl_DataIni.Location = New System.Drawing.Point(63, 2)
        Me.lbl_DataIni.Size = New System.Drawing.Size(100, 20)
        '
        'lbl_km
        '
        Me.lbl_km.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_km.ForeColor = System.Drawing.Color.Blue
        Me.lbl_km.Location = New System.Drawing.Point(-1, 29)
        Me.lbl_km.Size = New System.Drawing.Size(62, 15)
        Me.lbl_km.Text = "Odometro:"
        Me.lbl_km.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Km
        '
        Me.txb_Km.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Km.Location = New System.Drawing.Point(63, 26)
        Me.txb_Km.MaxLength = 7
        Me.txb_Km.Size = New System.Drawing.Size(66, 21)
        Me.txb_Km.Text = ""
        Me.txb_Km.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_odom
        '
        Me.lbl_odom.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_odom.Location = New System.Drawing.Point(132, 29)
        Me.lbl_odom.Size = New System.Drawing.Size(27, 15)
        Me.lbl_odom.Text = "Km"
        '
        'lbl_Local
        '
        Me.lbl_Local.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Local.Location = New System.Drawing.Point(-1, 53)
        Me.lbl_Local.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Local.Text = "Local:"
        Me.lbl_Local.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Local
        '
        Me.txb_Local.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Local.Location = New System.Drawing.Point(63, 50)
        Me.txb_Local.MaxLength = 100
        Me.txb_Local.Size = New System.Drawing.Size(170, 21)
        Me.txb_Local.Text = ""
        '
        'lbl_Custo
        '
        Me.lbl_Custo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Custo.Location = New System.Drawing.Point(-1, 77)
        Me.lbl_Custo.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Custo.Text = "Custo:"
        Me.lbl_Custo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Custo
        '
        Me.txb_Custo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Custo.Location = New System.Drawing.Point(63, 74)
        Me.txb_Custo.MaxLength = 12
        Me.txb_Custo.Size = New System.Drawing.Size(79, 21)
        Me.txb_Custo.Text = ""
        Me.txb_Custo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Interv
        '
        Me.lbl_Interv.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Interv.Location = New System.Drawing.Point(3, 99)
        Me.lbl_Interv.Size = New System.Drawing.Size(230, 15)
        Me.lbl_Interv.Text = "Intervenções efectuadas:"
        '
        'lst_Interv
        '
        Me.lst_Interv.CheckOnClick = True
        Me.lst_Interv.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lst_Interv.Location = New System.Drawing.Point(3, 115)
        Me.lst_Interv.Size = New System.Drawing.Size(230, 64)
        '
        'lbl_Obs
        '
        Me.lbl_Obs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Obs.Location = New System.Drawing.Point(-1, 186)
        Me.lbl_Obs.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Obs.Text = "Notas:"
        Me.lbl_Obs.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Notas
        '
        Me.txb_Notas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Notas.Location = New System.Drawing.Point(63, 184)
        Me.txb_Notas.MaxLength = 255
        Me.txb_Notas.Multiline = True
        Me.txb_Notas.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txb_Notas.Size = New System.Drawing.Size(170, 38)
        Me.txb_Notas.Text = ""
        '
        'F_Revisoes
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 298)
        Me.Controls.Add(Me.lbl_Veic)
        Me.Controls.Add(Me.cmb_Veiculo)
        Me.Controls.Add(Me.lbl_Veiculo)
        Me.Controls.Add(Me.lbl_TotalReg)
        Me.Controls.Add(Me.pnl_Alteravel)
        Me.Controls.Add(Me.ToolBar1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Revisões"

    End Sub

End Class
