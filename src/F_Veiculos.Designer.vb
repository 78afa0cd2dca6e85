Partial Class F_Veiculos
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
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lbl_TotalReg As System.Windows.Forms.Label
    Friend WithEvents lbl_Veiculo As System.Windows.Forms.Label
    Friend WithEvents pnl_Alteravel As System.Windows.Forms.Panel
    Friend WithEvents pnl_Principal As System.Windows.Forms.Panel
    Friend WithEvents lbl_Matricula As System.Windows.Forms.Label
    Friend WithEvents txb_Matricula As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Marca As System.Windows.Forms.Label
    Friend WithEvents txb_Marca As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Modelo As System.Windows.Forms.Label
    Friend WithEvents txb_Modelo As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Combust As System.Windows.Forms.Label
    Friend WithEvents cmb_Combustivel As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Data As System.Windows.Forms.Label
    Friend WithEvents txb_Mes As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Barra1 As System.Windows.Forms.Label
    Friend WithEvents txb_Ano As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DataAq As System.Windows.Forms.Label
    Friend WithEvents txb_MesAq As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Barra2 As System.Windows.Forms.Label
    Friend WithEvents txb_AnoAq As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Custo As System.Windows.Forms.Label
    Friend WithEvents txb_Custo As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Moeda As System.Windows.Forms.Label
    Friend WithEvents lbl_OdomIni As System.Windows.Forms.Label
    Friend WithEvents txb_KmIni As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Un1 As System.Windows.Forms.Label
    Friend WithEvents lbl_Odometro As System.Windows.Forms.Label
    Friend WithEvents txb_Km As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Un2 As System.Windows.Forms.Label
    Friend WithEvents lbl_Revisao As System.Windows.Forms.Label
    Friend WithEvents txb_RevKm As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Un3 As System.Windows.Forms.Label
    Friend WithEvents lbl_Oleo As System.Windows.Forms.Label
    Friend WithEvents txb_OleoKm As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Un4 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Veiculos))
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
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.lbl_TotalReg = New System.Windows.Forms.Label
        Me.lbl_Veiculo = New System.Windows.Forms.Label
        Me.pnl_Alteravel = New System.Windows.Forms.Panel
        Me.pnl_Principal = New System.Windows.Forms.Panel
        Me.lbl_Matricula = New System.Windows.Forms.Label
        Me.txb_Matricula = New System.Windows.Forms.TextBox
        Me.lbl_Marca = New System.Windows.Forms.Label
        Me.txb_Marca = New System.Windows.Forms.TextBox
        Me.lbl_Modelo = New System.Windows.Forms.Label
        Me.txb_Modelo = New System.Windows.Forms.TextBox
        Me.lbl_Combust = New System.Windows.Forms.Label
        Me.cmb_Combustivel = New System.Windows.Forms.ComboBox
        Me.lbl_Data = New System.Windows.Forms.Label
        Me.txb_Mes = New System.Windows.Forms.TextBox
        Me.lbl_Barra1 = New System.Windows.Forms.Label
        Me.txb_Ano = New System.Windows.Forms.TextBox
        Me.lbl_DataAq = New System.Windows.Forms.Label
        Me.txb_MesAq = New System.Windows.Forms.TextBox
        Me.lbl_Barra2 = New System.Windows.Forms.Label
        Me.txb_AnoAq = New System.Windows.Forms.TextBox
        Me.lbl_Custo = New System.Windows.Forms.Label
        Me.txb_Custo = New System.Windows.Forms.TextBox
        Me.lbl_Moeda = New System.Windows.Forms.Label
        Me.lbl_OdomIni = New System.Windows.Forms.Label
        Me.txb_KmIni = New System.Windows.Forms.TextBox
        Me.lbl_Un1 = New System.Windows.Forms.Label
        Me.lbl_Odometro = New System.Windows.Forms.Label
        Me.txb_Km = New System.Windows.Forms.TextBox
        Me.lbl_Un2 = New System.Windows.Forms.Label
        Me.lbl_Revisao = New System.Windows.Forms.Label
        Me.txb_RevKm = New System.Windows.Forms.TextBox
        Me.lbl_Un3 = New System.Windows.Forms.Label
        Me.lbl_Oleo = New System.Windows.Forms.Label
        Me.txb_OleoKm = New System.Windows.Forms.TextBox
        Me.lbl_Un4 = New System.Windows.Forms.Label
        '
        'ToolBar1
        '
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
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource9"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'lbl_TotalReg
        '
        Me.lbl_TotalReg.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_TotalReg.ForeColor = System.Drawing.Color.Blue
        Me.lbl_TotalReg.Location = New System.Drawing.Point(186, 22)
        Me.lbl_TotalReg.Size = New System.Drawing.Size(47, 16)
        Me.lbl_TotalReg.Text = "99/99"
        Me.lbl_TotalReg.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Veiculo
        '
        Me.lbl_Veiculo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veiculo.Location = New System.Drawing.Point(5, 3)
        Me.lbl_Veiculo.Size = New System.Drawing.Size(180, 34)
        Me.lbl_Veiculo.Text = "Marca Modelo"
        '
        'pnl_Alteravel
        '
        Me.pnl_Alteravel.BackColor = System.Drawing.Color.White
        Me.pnl_Alteravel.Controls.Add(Me.pnl_Principal)
        Me.pnl_Alteravel.Location = New System.Drawing.Point(0, 39)
        Me.pnl_Alteravel.Size = New System.Drawing.Size(240, 236)
        '
        'pnl_Principal
        '
        Me.pnl_Principal.BackColor = System.Drawing.Color.White
        Me.pnl_Principal.Controls.Add(Me.lbl_Matricula)
        Me.pnl_Principal.Controls.Add(Me.txb_Matricula)
        Me.pnl_Principal.Controls.Add(Me.lbl_Marca)
        Me.pnl_Principal.Controls.Add(Me.txb_Marca)
        Me.pnl_Principal.Controls.Add(Me.lbl_Modelo)
        Me.pnl_Principal.Controls.Add(Me.txb_Modelo)
        Me.pnl_Principal.Controls.Add(Me.lbl_Combust)
        Me.pnl_Principal.Controls.Add(Me.cmb_Combustivel)
        Me.pnl_Principal.Controls.Add(Me.lbl_Data)
        Me.pnl_Principal.Controls.Add(Me.txb_Mes)
        Me.pnl_Principal.Controls.Add(Me.lbl_Barra1)
        Me.pnl_Principal.Controls.Add(Me.txb_Ano)
        Me.pnl_Principal.Controls.Add(Me.lbl_DataAq)
        Me.pnl_Principal.Controls.Add(Me.txb_MesAq)
        Me.pnl_Principal.Controls.Add(Me.lbl_Barra2)
        Me.pnl_Principal.Controls.Add(Me.txb_AnoAq)
        Me.pnl_Principal.Controls.Add(Me.lbl_Custo)
        Me.pnl_Principal.Controls.Add(Me.txb_Custo)
        Me.pnl_Principal.Controls.Add(Me.lbl_Moeda)
        Me.pnl_Principal.Controls.Add(Me.lbl_OdomIni)
        Me.pnl_Principal.Controls.Add(Me.txb_KmIni)
        Me.pnl_Principal.Controls.Add(Me.lbl_Un1)
        Me.pnl_Principal.Controls.Add(Me.lbl_Odometro)
        Me.pnl_Principal.Controls.Add(Me.txb_Km)
        Me.pnl_Principal.Controls.Add(Me.lbl_Un2)
        Me.pnl_Principal.Controls.Add(Me.lbl_Revisao)
        Me.pnl_Principal.Controls.Add(Me.txb_RevKm)
        Me.pnl_Principal.Controls.Add(Me.lbl_Un3)
        Me.pnl_Principal.Controls.Add(Me.lbl_Oleo)
        Me.pnl_Principal.Controls.Add(Me.txb_OleoKm)
        Me.pnl_Principal.Controls.Add(Me.lbl_Un4)
        Me.pnl_Principal.Location = New System.Drawing.Point(0, 0)
        Me.pnl_Principal.Size = New System.Drawing.Size(240, 236)
        '
        'lbl_Matricula
        '
        Me.lbl_Matricula.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Matricula.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Matricula.Location = New System.Drawing.Point(0, 5)
        Me.lbl_Matricula.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Matricula.Text = "Matrícula:"
        Me.lbl_Matricula.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Matricula
        '
        Me.txb_Matricula.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Matricula.Location = New System.Drawing.Point(100, 3)
        Me.txb_Matricula.MaxLength = 15
        Me.txb_Matricula.Size = New System.Drawing.Size(90, 20)
        Me.txb_Matricula.Text = ""
        '
        'lbl_Marca
        '
        Me.lbl_Marca.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Marca.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Marca.Location = New System.Drawing.Point(0, 26)
        Me.lbl_Marca.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Marca.Text = "Marca:"
        Me.lbl_Marca.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Marca
        '
        Me.txb_Marca.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Marca.Location = New System.Drawing.Point(100, 24)
        Me.txb_Marca.MaxLength = 40
        Me.txb_Marca.Size = New System.Drawing.Size(130, 20)
        Me.txb_Marca.Text = ""
        '
        'lbl_Modelo
        '
        Me.lbl_Modelo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Modelo.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Modelo.Location = New System.Drawing.Point(0, 47)
        Me.lbl_Modelo.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Modelo.Text = "Modelo:"
        Me.lbl_Modelo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Modelo
        '
        Me.txb_Modelo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Modelo.Location = New System.Drawing.Point(100, 45)
        Me.txb_Modelo.MaxLength = 40
        Me.txb_Modelo.Size = New System.Drawing.Size(130, 20)
        Me.txb_Modelo.Text = ""
        '
        'lbl_Combust
        '
        Me.lbl_Combust.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Combust.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Combust.Location = New System.Drawing.Point(0, 68)
        Me.lbl_Combust.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Combust.Text = "Combustível:"
        Me.lbl_Combust.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmb_Combustivel
        '
        Me.cmb_Combustivel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Combustivel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Combustivel.Location = New System.Drawing.Point(100, 66)
        Me.cmb_Combustivel.Size = New System.Drawing.Size(130, 21)
        '
        'lbl_Data
        '
        Me.lbl_Data.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Data.Location = New System.Drawing.Point(0, 89)
        Me.lbl_Data.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Data.Text = "Data matrícula:"
        Me.lbl_Data.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Mes
        '
        Me.txb_Mes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Mes.Location = New System.Drawing.Point(100, 87)
        Me.txb_Mes.MaxLength = 2
        Me.txb_Mes.Size = New System.Drawing.Size(26, 20)
        Me.txb_Mes.Text = ""
        Me.txb_Mes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Barra1
        '
        Me.lbl_Barra1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Barra1.Location = New System.Drawing.Point(126, 89)
        Me.lbl_Barra1.Size = New System.Drawing.Size(10, 16)
        Me.lbl_Barra1.Text = "/"
        Me.lbl_Barra1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txb_Ano
        '
        Me.txb_Ano.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Ano.Location = New System.Drawing.Point(136, 87)
        Me.txb_Ano.MaxLength = 4
        Me.txb_Ano.Size = New System.Drawing.Size(40, 20)
        Me.txb_Ano.Text = ""
        Me.txb_Ano.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_DataAq
        '
        Me.lbl_DataAq.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_DataAq.Location = New System.Drawing.Point(0, 110)
        Me.lbl_DataAq.Size = New System.Drawing.Size(97, 16)
        Me.lbl_DataAq.Text = "Data aquisição:"
        Me.lbl_DataAq.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_MesAq
        '
        Me.txb_MesAq.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_MesAq.Location = New System.Drawing.Point(100, 108)
        Me.txb_MesAq.MaxLength = 2
        Me.txb_MesAq.Size = New System.Drawing.Size(26, 20)
        Me.txb_MesAq.Text = ""
        Me.txb_MesAq.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Barra2
        '
        Me.lbl_Barra2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Barra2.Location = New System.Drawing.Point(126, 110)
        Me.lbl_Barra2.Size = New System.Drawing.Size(10, 16)
        Me.lbl_Barra2.Text = "/"
        Me.lbl_Barra2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txb_AnoAq
        '
        Me.txb_AnoAq.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_AnoAq.Location = New System.Drawing.Point(136, 108)
        Me.txb_AnoAq.MaxLength = 4
        Me.txb_AnoAq.Size = New System.Drawing.Size(40, 20)
        Me.txb_AnoAq.Text = ""
        Me.txb_AnoAq.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Custo
        '
        Me.lbl_Custo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Custo.Location = New System.Drawing.Point(0, 131)
        Me.lbl_Custo.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Custo.Text = "Custo:"
        Me.lbl_Custo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Custo
        '
        Me.txb_Custo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Custo.Location = New System.Drawing.Point(100, 129)
        Me.txb_Custo.MaxLength = 12
        Me.txb_Custo.Size = New System.Drawing.Size(76, 20)
        Me.txb_Custo.Text = ""
        Me.txb_Custo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Moeda
        '
        Me.lbl_Moeda.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Moeda.Location = New System.Drawing.Point(179, 131)
        Me.lbl_Moeda.Size = New System.Drawing.Size(24, 16)
        Me.lbl_Moeda.Text = "€"
        '
        'lbl_OdomIni
        '
        Me.lbl_OdomIni.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_OdomIni.ForeColor = System.Drawing.Color.Blue
        Me.lbl_OdomIni.Location = New System.Drawing.Point(0, 152)
        Me.lbl_OdomIni.Size = New System.Drawing.Size(97, 16)
        Me.lbl_OdomIni.Text = "Odómetro inicial:"
        Me.lbl_OdomIni.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_KmIni
        '
        Me.txb_KmIni.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_KmIni.Location = New System.Drawing.Point(100, 150)
        Me.txb_KmIni.MaxLength = 7
        Me.txb_KmIni.Size = New System.Drawing.Size(76, 20)
        Me.txb_KmIni.Text = ""
        Me.txb_KmIni.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Un1
        '
        Me.lbl_Un1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Un1.Location = New System.Drawing.Point(179, 152)
        Me.lbl_Un1.Size = New System.Drawing.Size(24, 16)
        Me.lbl_Un1.Text = "Km"
        '
        'lbl_Odometro
        '
        Me.lbl_Odometro.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Odometro.Location = New System.Drawing.Point(0, 173)
        Me.lbl_Odometro.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Odometro.Text = "Odómetro:"
        Me.lbl_Odometro.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_Km
        '
        Me.txb_Km.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Km.Location = New System.Drawing.Point(100, 171)
        Me.txb_Km.MaxLength = 7
        Me.txb_Km.ReadOnly = True
        Me.txb_Km.Size = New System.Drawing.Size(76, 20)
        Me.txb_Km.TabStop = False
        Me.txb_Km.Text = ""
        Me.txb_Km.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Un2
        '
        Me.lbl_Un2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Un2.Location = New System.Drawing.Point(179, 173)
        Me.lbl_Un2.Size = New System.Drawing.Size(24, 16)
        Me.lbl_Un2.Text = "Km"
        '
        'lbl_Revisao
        '
        Me.lbl_Revisao.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Revisao.Location = New System.Drawing.Point(0, 194)
        Me.lbl_Revisao.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Revisao.Text = "Revisão cada:"
        Me.lbl_Revisao.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_RevKm
        '
        Me.txb_RevKm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_RevKm.Location = New System.Drawing.Point(100, 192)
        Me.txb_RevKm.MaxLength = 7
        Me.txb_RevKm.Size = New System.Drawing.Size(76, 20)
        Me.txb_RevKm.Text = ""
        Me.txb_RevKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Un3
        '
        Me.lbl_Un3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Un3.Location = New System.Drawing.Point(179, 194)
        Me.lbl_Un3.Size = New System.Drawing.Size(24, 16)
        Me.lbl_Un3.Text = "Km"
        '
        'lbl_Oleo
        '
        Me.lbl_Oleo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Oleo.Location = New System.Drawing.Point(0, 215)
        Me.lbl_Oleo.Size = New System.Drawing.Size(97, 16)
        Me.lbl_Oleo.Text = "Óleo cada:"
        Me.lbl_Oleo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_OleoKm
        '
        Me.txb_OleoKm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_OleoKm.Location = New System.Drawing.Point(100, 213)
        Me.txb_OleoKm.MaxLength = 7
        Me.txb_OleoKm.Size = New System.Drawing.Size(76, 20)
        Me.txb_OleoKm.Text = ""
        Me.txb_OleoKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Un4
        '
        Me.lbl_Un4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Un4.Location = New System.Drawing.Point(179, 215)
        Me.lbl_Un4.Size = New System.Drawing.Size(24, 16)
        Me.lbl_Un4.Text = "Km"
        '
        'F_Veiculos
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 302)
        Me.Controls.Add(Me.lbl_TotalReg)
        Me.Controls.Add(Me.lbl_Veiculo)
        Me.Controls.Add(Me.pnl_Alteravel)
        Me.Controls.Add(Me.ToolBar1)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = MainTable

    End Sub

End Class
