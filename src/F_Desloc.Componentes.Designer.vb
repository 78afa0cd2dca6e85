Partial Public Class F_Desloc
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Desloc))
        Me.pnl_Alteravel = New System.Windows.Forms.Panel
        Me.pnl_Principal = New System.Windows.Forms.Panel
        Me.lbl_DataFim = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.UpDown_MinFim = New System.Windows.Forms.NumericUpDown
        Me.UpDown_HoraIni = New System.Windows.Forms.NumericUpDown
        Me.lbl_OdomFim = New System.Windows.Forms.Label
        Me.lbl_odom = New System.Windows.Forms.Label
        Me.chk_Servico = New System.Windows.Forms.CheckBox
        Me.txb_TotalKm = New System.Windows.Forms.TextBox
        Me.txb_FimKm = New System.Windows.Forms.TextBox
        Me.txb_IniKm = New System.Windows.Forms.TextBox
        Me.txb_Notas = New System.Windows.Forms.TextBox
        Me.lbl_Fim = New System.Windows.Forms.Label
        Me.lbl_Inicio = New System.Windows.Forms.Label
        Me.lbl_h = New System.Windows.Forms.Label
        Me.lbl_mm = New System.Windows.Forms.Label
        Me.UpDown_MinIni = New System.Windows.Forms.NumericUpDown
        Me.UpDown_HoraFim = New System.Windows.Forms.NumericUpDown
        Me.lbl_Hora2 = New System.Windows.Forms.Label
        Me.lbl_Hora = New System.Windows.Forms.Label
        Me.lbl_Viagem = New System.Windows.Forms.Label
        Me.lbl_Data2 = New System.Windows.Forms.Label
        Me.lbl_Data = New System.Windows.Forms.Label
        Me.lbl_km2 = New System.Windows.Forms.Label
        Me.lbl_km = New System.Windows.Forms.Label
        Me.lbl_Obs = New System.Windows.Forms.Label
        Me.lbl_DataIni = New System.Windows.Forms.Label
        Me.txb_Viagem = New System.Windows.Forms.TextBox
        Me.chk_Data = New System.Windows.Forms.CheckBox
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.pic_Grelha = New System.Windows.Forms.PictureBox
        Me.cmb_Veiculo = New System.Windows.Forms.ComboBox
        Me.lbl_Veic = New System.Windows.Forms.Label
        Me.pic_Form = New System.Windows.Forms.PictureBox
        Me.TableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.col_DataIni = New System.Windows.Forms.DataGridTextBoxColumn
        Me.col_ins = New System.Windows.Forms.DataGridTextBoxColumn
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
        Me.bt_Up = New System.Windows.Forms.ToolBarButton
        Me.bt_Down = New System.Windows.Forms.ToolBarButton
        Me.bt_Ajuda = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        Me.lbl_Veiculo = New System.Windows.Forms.Label
        Me.lbl_TotalReg = New System.Windows.Forms.Label
        Me.pnl_Grelha = New System.Windows.Forms.Panel
        Me.dGrid = New System.Windows.Forms.DataGrid
        Me.pic_SearchMode = New System.Windows.Forms.PictureBox
        Me.bt_Despesas = New System.Windows.Forms.PictureBox
        '
        'pnl_Alteravel
        '
        Me.pnl_Alteravel.BackColor = System.Drawing.Color.White
        Me.pnl_Alteravel.Controls.Add(Me.pnl_Principal)
        Me.pnl_Alteravel.Location = New System.Drawing.Point(0, 41)
        Me.pnl_Alteravel.Size = New System.Drawing.Size(240, 231)
        '
        'pnl_Principal
        '
        Me.pnl_Principal.BackColor = System.Drawing.Color.White
        Me.pnl_Principal.Controls.Add(Me.lbl_DataFim)
        Me.pnl_Principal.Controls.Add(Me.Label2)
        Me.pnl_Principal.Controls.Add(Me.Label1)
        Me.pnl_Principal.Controls.Add(Me.UpDown_MinFim)
        Me.pnl_Principal.Controls.Add(Me.UpDown_HoraIni)
        Me.pnl_Principal.Controls.Add(Me.lbl_OdomFim)
        Me.pnl_Principal.Controls.Add(Me.lbl_odom)
        Me.pnl_Principal.Controls.Add(Me.chk_Servico)
        Me.pnl_Principal.Controls.Add(Me.txb_TotalKm)
        Me.pnl_Principal.Controls.Add(Me.txb_FimKm)
        Me.pnl_Principal.Controls.Add(Me.txb_IniKm)
        Me.pnl_Principal.Controls.Add(Me.txb_Notas)
        Me.pnl_Principal.Controls.Add(Me.lbl_Fim)
        Me.pnl_Principal.Controls.Add(Me.lbl_Inicio)
        Me.pnl_Principal.Controls.Add(Me.lbl_h)
        Me.pnl_Principal.Controls.Add(Me.lbl_mm)
        Me.pnl_Principal.Controls.Add(Me.UpDown_MinIni)
        Me.pnl_Principal.Controls.Add(Me.UpDown_HoraFim)
        Me.pnl_Principal.Controls.Add(Me.lbl_Hora2)
        Me.pnl_Principal.Controls.Add(Me.lbl_Hora)
        Me.pnl_Principal.Controls.Add(Me.lbl_Viagem)
        Me.pnl_Principal.Controls.Add(Me.lbl_Data2)
        Me.pnl_Principal.Controls.Add(Me.lbl_Data)
        Me.pnl_Principal.Controls.Add(Me.lbl_km2)
        Me.pnl_Principal.Controls.Add(Me.lbl_km)
        Me.pnl_Principal.Controls.Add(Me.lbl_Obs)
        Me.pnl_Principal.Controls.Add(Me.lbl_DataIni)
        Me.pnl_Principal.Controls.Add(Me.txb_Viagem)
        Me.pnl_Principal.Controls.Add(Me.chk_Data)
        Me.pnl_Principal.Size = New System.Drawing.Size(246, 229)
        '
        'lbl_DataFim
        '
        Me.lbl_DataFim.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbl_DataFim.Location = New System.Drawing.Point(63, 114)
        Me.lbl_DataFim.Size = New System.Drawing.Size(83, 20)
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label2.Location = New System.Drawing.Point(117, 141)
        Me.Label2.Size = New System.Drawing.Size(12, 15)
        Me.Label2.Text = ":"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(117, 68)
        Me.Label1.Size = New System.Drawing.Size(12, 15)
        Me.Label1.Text = ":"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'UpDown_MinFim
        '
        Me.UpDown_MinFim.Location = New System.Drawing.Point(133, 138)
        Me.UpDown_MinFim.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.UpDown_MinFim.Size = New System.Drawing.Size(50, 21)
        '
        'UpDown_HoraIni
        '
        Me.UpDown_HoraIni.Location = New System.Drawing.Point(63, 65)
        Me.UpDown_HoraIni.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.UpDown_HoraIni.Size = New System.Drawing.Size(50, 21)
        '
        'lbl_OdomFim
        '
        Me.lbl_OdomFim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_OdomFim.Location = New System.Drawing.Point(201, 165)
        Me.lbl_OdomFim.Size = New System.Drawing.Size(32, 15)
        Me.lbl_OdomFim.Text = "Km"
        '
        'lbl_odom
        '
        Me.lbl_odom.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_odom.Location = New System.Drawing.Point(131, 92)
        Me.lbl_odom.Size = New System.Drawing.Size(27, 15)
        Me.lbl_odom.Text = "Km"
        '
        'chk_Servico
        '
        Me.chk_Servico.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chk_Servico.Location = New System.Drawing.Point(163, 89)
        Me.chk_Servico.Size = New System.Drawing.Size(72, 20)
        Me.chk_Servico.Text = "Serviço"
        '
        'txb_TotalKm
        '
        Me.txb_TotalKm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_TotalKm.Location = New System.Drawing.Point(133, 162)
        Me.txb_TotalKm.MaxLength = 9
        Me.txb_TotalKm.Size = New System.Drawing.Size(66, 21)
        Me.txb_TotalKm.Text = ""
        Me.txb_TotalKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_FimKm
        '
        Me.txb_FimKm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_FimKm.Location = New System.Drawing.Point(63, 162)
        Me.txb_FimKm.MaxLength = 7
        Me.txb_FimKm.Size = New System.Drawing.Size(66, 21)
        Me.txb_FimKm.Text = ""
        Me.txb_FimKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_IniKm
        '
        Me.txb_IniKm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_IniKm.Location = New System.Drawing.Point(63, 89)
        Me.txb_IniKm.MaxLength = 7
        Me.txb_IniKm.Size = New System.Drawing.Size(66, 21)
        Me.txb_IniKm.Text = ""
        Me.txb_IniKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_Notas
        '
        Me.txb_Notas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Notas.Location = New System.Drawing.Point(63, 187)
        Me.txb_Notas.MaxLength = 255
        Me.txb_Notas.Multiline = True
        Me.txb_Notas.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txb_Notas.Size = New System.Drawing.Size(176, 35)
        Me.txb_Notas.Text = ""
        '
        'lbl_Fim
        '
        Me.lbl_Fim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lbl_Fim.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbl_Fim.Location = New System.Drawing.Point(175, 117)
        Me.lbl_Fim.Size = New System.Drawing.Size(47, 14)
        Me.lbl_Fim.Text = "Fim"
        '
        'lbl_Inicio
        '
        Me.lbl_Inicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lbl_Inicio.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lbl_Inicio.Location = New System.Drawing.Point(175, 44)
        Me.lbl_Inicio.Size = New System.Drawing.Size(47, 14)
        Me.lbl_Inicio.Text = "Início"
        '
        'lbl_h
        '
        Me.lbl_h.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_h.Location = New System.Drawing.Point(192, 68)
        Me.lbl_h.Size = New System.Drawing.Size(46, 15)
        Me.lbl_h.Text = "(hh:mm)"
        '
        'lbl_mm
        '
        Me.lbl_mm.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_mm.Location = New System.Drawing.Point(193, 141)
        Me.lbl_mm.Size = New System.Drawing.Size(46, 15)
        Me.lbl_mm.Text = "(hh:mm)"
        '
        'UpDown_MinIni
        '
        Me.UpDown_MinIni.Location = New System.Drawing.Point(133, 65)
        Me.UpDown_MinIni.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.UpDown_MinIni.Size = New System.Drawing.Size(50, 21)
        '
        'UpDown_HoraFim
        '
        Me.UpDown_HoraFim.Location = New System.Drawing.Point(63, 138)
        Me.UpDown_HoraFim.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.UpDown_HoraFim.Size = New System.Drawing.Size(50, 21)
        '
        'lbl_Hora2
        '
        Me.lbl_Hora2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Hora2.ForeColor = System.Drawing.Color.Black
        Me.lbl_Hora2.Location = New System.Drawing.Point(-1, 141)
        Me.lbl_Hora2.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Hora2.Text = "Hora:"
        Me.lbl_Hora2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Hora
        '
        Me.lbl_Hora.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Hora.ForeColor = System.Drawing.Color.Black
        Me.lbl_Hora.Location = New System.Drawing.Point(-1, 68)
        Me.lbl_Hora.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Hora.Text = "Hora:"
        Me.lbl_Hora.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Viagem
        '
        Me.lbl_Viagem.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Viagem.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Viagem.Location = New System.Drawing.Point(7, 0)
        Me.lbl_Viagem.Size = New System.Drawing.Size(54, 15)
        Me.lbl_Viagem.Text = "Viagem:"
        Me.lbl_Viagem.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Data2
        '
        Me.lbl_Data2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Data2.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Data2.Location = New System.Drawing.Point(7, 117)
        Me.lbl_Data2.Size = New System.Drawing.Size(54, 15)
        Me.lbl_Data2.Text = "Data:"
        Me.lbl_Data2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Data
        '
        Me.lbl_Data.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Data.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Data.Location = New System.Drawing.Point(-1, 44)
        Me.lbl_Data.Size = New System.Drawing.Size(62, 15)
        Me.lbl_Data.Text = "Data:"
        Me.lbl_Data.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_km2
        '
        Me.lbl_km2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_km2.ForeColor = System.Drawing.Color.Blue
        Me.lbl_km2.Location = New System.Drawing.Point(3, 165)
        Me.lbl_km2.Size = New System.Drawing.Size(58, 15)
        Me.lbl_km2.Text = "Odom."
        Me.lbl_km2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_km
        '
        Me.lbl_km.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_km.ForeColor = System.Drawing.Color.Blue
        Me.lbl_km.Location = New System.Drawing.Point(3, 92)
        Me.lbl_km.Size = New System.Drawing.Size(58, 15)
        Me.lbl_km.Text = "C. kilóm.:"
        Me.lbl_km.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Obs
        '
        Me.lbl_Obs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Obs.Location = New System.Drawing.Point(7, 187)
        Me.lbl_Obs.Size = New System.Drawing.Size(54, 15)
        Me.lbl_Obs.Text = "Obs:"
        Me.lbl_Obs.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_DataIni
        '
        Me.lbl_DataIni.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbl_DataIni.Location = New System.Drawing.Point(63, 41)
        Me.lbl_DataIni.Size = New System.Drawing.Size(83, 20)
        '
        'txb_Viagem
        '
        Me.txb_Viagem.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Viagem.Location = New System.Drawing.Point(63, 2)
        Me.txb_Viagem.MaxLength = 100
        Me.txb_Viagem.Multiline = True
        Me.txb_Viagem.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txb_Viagem.Size = New System.Drawing.Size(176, 35)
        Me.txb_Viagem.Text = ""
        '
        'chk_Data
        '
        Me.chk_Data.Checked = True
        Me.chk_Data.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Data.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chk_Data.Location = New System.Drawing.Point(0, 19)
        Me.chk_Data.Size = New System.Drawing.Size(64, 18)
        Me.chk_Data.Text = "s/ datas"
        Me.chk_Data.Visible = False
        '
        'pic_Grelha
        '
        Me.pic_Grelha.Image = CType(resources.GetObject("pic_Grelha.Image"), System.Drawing.Image)
        Me.pic_Grelha.Location = New System.Drawing.Point(213, 4)
        Me.pic_Grelha.Size = New System.Drawing.Size(20, 18)
        Me.pic_Grelha.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'cmb_Veiculo
        '
        Me.cmb_Veiculo.Location = New System.Drawing.Point(63, 3)
        Me.cmb_Veiculo.Size = New System.Drawing.Size(102, 21)
        '
        'lbl_Veic
        '
        Me.lbl_Veic.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veic.Location = New System.Drawing.Point(1, 5)
        Me.lbl_Veic.Size = New System.Drawing.Size(61, 16)
        Me.lbl_Veic.Text = "Veículo:"
        Me.lbl_Veic.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pic_Form
        '
        Me.pic_Form.Image = CType(resources.GetObject("pic_Form.Image"), System.Drawing.Image)
        Me.pic_Form.Location = New System.Drawing.Point(213, 4)
        Me.pic_Form.Size = New System.Drawing.Size(20, 18)
        Me.pic_Form.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'TableStyle1
        '
        Me.TableStyle1.GridColumnStyles.Add(Me.col_DataIni)
        Me.TableStyle1.GridColumnStyles.Add(Me.col_ins)
        '
        'col_DataIni
        '
        Me.col_DataIni.HeaderText = "Data Inicio"
        Me.col_DataIni.MappingName = "de_dataIni"
        Me.col_DataIni.NullText = "(null)"
        '
        'col_ins
        '
        Me.col_ins.HeaderText = "ins"
        Me.col_ins.MappingName = "ins"
        Me.col_ins.NullText = "(null)"
        Me.col_ins.Width = 0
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
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource11"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource12"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lbl_Veiculo
        '
        Me.lbl_Veiculo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veiculo.Location = New System.Drawing.Point(0, 24)
        Me.lbl_Veiculo.Size = New System.Drawing.Size(190, 16)
        Me.lbl_Veiculo.Text = "carro"
        Me.lbl_Veiculo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbl_TotalReg
        '
        Me.lbl_TotalReg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_TotalReg.ForeColor = System.Drawing.Color.Blue
        Me.lbl_TotalReg.Location = New System.Drawing.Point(196, 24)
        Me.lbl_TotalReg.Size = New System.Drawing.Size(37, 16)
        Me.lbl_TotalReg.Text = "99/99"
        Me.lbl_TotalReg.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'pnl_Grelha
        '
        Me.pnl_Grelha.Controls.Add(Me.dGrid)
        Me.pnl_Grelha.Location = New System.Drawing.Point(-3, 41)
        Me.pnl_Grelha.Size = New System.Drawing.Size(240, 231)
        Me.pnl_Grelha.Visible = False
        '
        'dGrid
        '
        Me.dGrid.ContextMenu = Me.cMenu_Grid
        Me.dGrid.GridLineColor = System.Drawing.SystemColors.HotTrack
        Me.dGrid.HeaderForeColor = System.Drawing.SystemColors.HotTrack
        Me.dGrid.Location = New System.Drawing.Point(4, 2)
        Me.dGrid.Size = New System.Drawing.Size(236, 223)
        Me.dGrid.Text = "Deslocações"
        '
        'pic_SearchMode
        '
        Me.pic_SearchMode.Image = CType(resources.GetObject("pic_SearchMode.Image"), System.Drawing.Image)
        Me.pic_SearchMode.Location = New System.Drawing.Point(171, 4)
        Me.pic_SearchMode.Size = New System.Drawing.Size(20, 18)
        Me.pic_SearchMode.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pic_SearchMode.Visible = False
        '
        'bt_Despesas
        '
        Me.bt_Despesas.Image = CType(resources.GetObject("bt_Despesas.Image"), System.Drawing.Image)
        Me.bt_Despesas.Location = New System.Drawing.Point(171, 4)
        Me.bt_Despesas.Size = New System.Drawing.Size(20, 18)
        Me.bt_Despesas.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'F_Desloc
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 300)
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.pic_SearchMode)
        Me.Controls.Add(Me.lbl_Veic)
        Me.Controls.Add(Me.cmb_Veiculo)
        Me.Controls.Add(Me.lbl_Veiculo)
        Me.Controls.Add(Me.lbl_TotalReg)
        Me.Controls.Add(Me.pic_Grelha)
        Me.Controls.Add(Me.pic_Form)
        Me.Controls.Add(Me.pnl_Alteravel)
        Me.Controls.Add(Me.pnl_Grelha)
        Me.Controls.Add(Me.bt_Despesas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Deslocações"

    End Sub

End Class
