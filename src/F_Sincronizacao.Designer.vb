Partial Public Class F_Sincronizacao
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lbl_Servidor As System.Windows.Forms.Label
    Friend WithEvents txb_Servidor As System.Windows.Forms.TextBox
    Friend WithEvents txb_BaseDados As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents bt_Connect As System.Windows.Forms.Button
    Friend WithEvents pnl_Principal As System.Windows.Forms.Panel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents cmb_Sentido As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_SentidoSync As System.Windows.Forms.Label
    Friend WithEvents lbl_BD As System.Windows.Forms.Label
    Friend WithEvents pic_Sync As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_MobilePC As System.Windows.Forms.Label
    Friend WithEvents pic_PC As System.Windows.Forms.PictureBox
    Friend WithEvents pic_PPC As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_InfoBD As System.Windows.Forms.Label
    Friend WithEvents lbl_InfoSync As System.Windows.Forms.Label
    Friend WithEvents lbl_InfoReceive As System.Windows.Forms.Label
    Friend WithEvents lbl_InfoSend As System.Windows.Forms.Label
    Friend WithEvents lbl_InfoDelPC As System.Windows.Forms.Label
    Friend WithEvents lbl_InfoDelPPC As System.Windows.Forms.Label
    Friend WithEvents bt_Config As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents pic_ApagarPPC As System.Windows.Forms.PictureBox
    Friend WithEvents pic_ApagarPC As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Enviar As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Receber As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents bt_Sep As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Ajuda As System.Windows.Forms.ToolBarButton

    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Sincronizacao))
        Me.pic_PC = New System.Windows.Forms.PictureBox
        Me.lbl_SentidoSync = New System.Windows.Forms.Label
        Me.cmb_Sentido = New System.Windows.Forms.ComboBox
        Me.lbl_InfoBD = New System.Windows.Forms.Label
        Me.lbl_Servidor = New System.Windows.Forms.Label
        Me.txb_Servidor = New System.Windows.Forms.TextBox
        Me.lbl_BD = New System.Windows.Forms.Label
        Me.txb_BaseDados = New System.Windows.Forms.TextBox
        Me.bt_Connect = New System.Windows.Forms.Button
        Me.lbl_Info = New System.Windows.Forms.Label
        Me.pnl_Principal = New System.Windows.Forms.Panel
        Me.pic_ApagarPPC = New System.Windows.Forms.PictureBox
        Me.pic_ApagarPC = New System.Windows.Forms.PictureBox
        Me.pic_Enviar = New System.Windows.Forms.PictureBox
        Me.pic_Receber = New System.Windows.Forms.PictureBox
        Me.lbl_InfoDelPC = New System.Windows.Forms.Label
        Me.lbl_InfoSend = New System.Windows.Forms.Label
        Me.lbl_InfoReceive = New System.Windows.Forms.Label
        Me.lbl_InfoSync = New System.Windows.Forms.Label
        Me.lbl_MobilePC = New System.Windows.Forms.Label
        Me.pic_PPC = New System.Windows.Forms.PictureBox
        Me.pic_Sync = New System.Windows.Forms.PictureBox
        Me.lbl_InfoDelPPC = New System.Windows.Forms.Label
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.ToolBar = New System.Windows.Forms.ToolBar
        Me.bt_Config = New System.Windows.Forms.ToolBarButton
        Me.bt_Sep = New System.Windows.Forms.ToolBarButton
        Me.bt_Ajuda = New System.Windows.Forms.ToolBarButton
        Me.ImageList1 = New System.Windows.Forms.ImageList
        '
        'pic_PC
        '
        Me.pic_PC.Image = CType(resources.GetObject("pic_PC.Image"), System.Drawing.Image)
        Me.pic_PC.Location = New System.Drawing.Point(75, 199)
        Me.pic_PC.Size = New System.Drawing.Size(32, 32)
        Me.pic_PC.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'lbl_SentidoSync
        '
        Me.lbl_SentidoSync.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_SentidoSync.Location = New System.Drawing.Point(56, 182)
        Me.lbl_SentidoSync.Size = New System.Drawing.Size(184, 15)
        Me.lbl_SentidoSync.Text = "Prioridade num Conflito"
        Me.lbl_SentidoSync.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmb_Sentido
        '
        Me.cmb_Sentido.Font = New System.Drawing.Font("Arial Black", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cmb_Sentido.Items.Add("->")
        Me.cmb_Sentido.Items.Add("<-")
        Me.cmb_Sentido.Location = New System.Drawing.Point(119, 202)
        Me.cmb_Sentido.Size = New System.Drawing.Size(45, 26)
        '
        'lbl_InfoBD
        '
        Me.lbl_InfoBD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_InfoBD.Location = New System.Drawing.Point(-1, 5)
        Me.lbl_InfoBD.Size = New System.Drawing.Size(237, 20)
        Me.lbl_InfoBD.Text = "Informação da Base de Dados"
        Me.lbl_InfoBD.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbl_Servidor
        '
        Me.lbl_Servidor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Servidor.Location = New System.Drawing.Point(10, 34)
        Me.lbl_Servidor.Size = New System.Drawing.Size(88, 20)
        Me.lbl_Servidor.Text = "Servidor:"
        '
        'txb_Servidor
        '
        Me.txb_Servidor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txb_Servidor.Location = New System.Drawing.Point(10, 58)
        Me.txb_Servidor.MaxLength = 30
        Me.txb_Servidor.Size = New System.Drawing.Size(238, 21)
        Me.txb_Servidor.Text = ""
        '
        'lbl_BD
        '
        Me.lbl_BD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_BD.Location = New System.Drawing.Point(10, 90)
        Me.lbl_BD.Size = New System.Drawing.Size(112, 20)
        Me.lbl_BD.Text = "Base de Dados:"
        '
        'txb_BaseDados
        '
        Me.txb_BaseDados.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.txb_BaseDados.Location = New System.Drawing.Point(10, 114)
        Me.txb_BaseDados.MaxLength = 40
        Me.txb_BaseDados.Size = New System.Drawing.Size(238, 21)
        Me.txb_BaseDados.Text = ""
        '
        'bt_Connect
        '
        Me.bt_Connect.Location = New System.Drawing.Point(66, 146)
        Me.bt_Connect.Size = New System.Drawing.Size(126, 24)
        Me.bt_Connect.Text = "Testar Ligação"
        '
        'lbl_Info
        '
        Me.lbl_Info.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Info.Location = New System.Drawing.Point(-3, 192)
        Me.lbl_Info.Size = New System.Drawing.Size(240, 61)
        Me.lbl_Info.Text = "Esta informação está disponível na opção «Informação da Base de Dados» do Menu de" & _
        " Diversos no Kilometer PC"
        Me.lbl_Info.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnl_Principal
        '
        Me.pnl_Principal.Controls.Add(Me.pic_ApagarPPC)
        Me.pnl_Principal.Controls.Add(Me.pic_ApagarPC)
        Me.pnl_Principal.Controls.Add(Me.pic_Enviar)
        Me.pnl_Principal.Controls.Add(Me.pic_Receber)
        Me.pnl_Principal.Controls.Add(Me.lbl_InfoDelPC)
        Me.pnl_Principal.Controls.Add(Me.lbl_InfoSend)
        Me.pnl_Principal.Controls.Add(Me.lbl_InfoReceive)
        Me.pnl_Principal.Controls.Add(Me.lbl_InfoSync)
        Me.pnl_Principal.Controls.Add(Me.lbl_MobilePC)
        Me.pnl_Principal.Controls.Add(Me.pic_PPC)
        Me.pnl_Principal.Controls.Add(Me.pic_Sync)
        Me.pnl_Principal.Controls.Add(Me.cmb_Sentido)
        Me.pnl_Principal.Controls.Add(Me.pic_PC)
        Me.pnl_Principal.Controls.Add(Me.lbl_SentidoSync)
        Me.pnl_Principal.Controls.Add(Me.lbl_InfoDelPPC)
        Me.pnl_Principal.Size = New System.Drawing.Size(242, 264)
        '
        'pic_ApagarPPC
        '
        Me.pic_ApagarPPC.Image = CType(resources.GetObject("pic_ApagarPPC.Image"), System.Drawing.Image)
        Me.pic_ApagarPPC.Location = New System.Drawing.Point(2, 154)
        Me.pic_ApagarPPC.Size = New System.Drawing.Size(32, 32)
        Me.pic_ApagarPPC.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'pic_ApagarPC
        '
        Me.pic_ApagarPC.Image = CType(resources.GetObject("pic_ApagarPC.Image"), System.Drawing.Image)
        Me.pic_ApagarPC.Location = New System.Drawing.Point(2, 117)
        Me.pic_ApagarPC.Size = New System.Drawing.Size(32, 32)
        Me.pic_ApagarPC.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'pic_Enviar
        '
        Me.pic_Enviar.Image = CType(resources.GetObject("pic_Enviar.Image"), System.Drawing.Image)
        Me.pic_Enviar.Location = New System.Drawing.Point(2, 80)
        Me.pic_Enviar.Size = New System.Drawing.Size(32, 32)
        Me.pic_Enviar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'pic_Receber
        '
        Me.pic_Receber.Image = CType(resources.GetObject("pic_Receber.Image"), System.Drawing.Image)
        Me.pic_Receber.Location = New System.Drawing.Point(2, 43)
        Me.pic_Receber.Size = New System.Drawing.Size(32, 32)
        Me.pic_Receber.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'lbl_InfoDelPC
        '
        Me.lbl_InfoDelPC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_InfoDelPC.Location = New System.Drawing.Point(39, 117)
        Me.lbl_InfoDelPC.Size = New System.Drawing.Size(201, 32)
        Me.lbl_InfoDelPC.Text = "Apagar registos no PC"
        '
        'lbl_InfoSend
        '
        Me.lbl_InfoSend.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_InfoSend.Location = New System.Drawing.Point(39, 80)
        Me.lbl_InfoSend.Size = New System.Drawing.Size(201, 32)
        Me.lbl_InfoSend.Text = "Apagar registos no PC e enviar os do Pocket PC"
        '
        'lbl_InfoReceive
        '
        Me.lbl_InfoReceive.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_InfoReceive.Location = New System.Drawing.Point(39, 43)
        Me.lbl_InfoReceive.Size = New System.Drawing.Size(201, 32)
        Me.lbl_InfoReceive.Text = "Apagar registos no Pocket PC e enviar os do PC"
        '
        'lbl_InfoSync
        '
        Me.lbl_InfoSync.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_InfoSync.Location = New System.Drawing.Point(39, 6)
        Me.lbl_InfoSync.Size = New System.Drawing.Size(201, 32)
        Me.lbl_InfoSync.Text = "Sincronizar a Informação"
        '
        'lbl_MobilePC
        '
        Me.lbl_MobilePC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_MobilePC.ForeColor = System.Drawing.Color.FromArgb(192, 0, 0)
        Me.lbl_MobilePC.Location = New System.Drawing.Point(-3, 231)
        Me.lbl_MobilePC.Size = New System.Drawing.Size(248, 28)
        Me.lbl_MobilePC.Text = "O Kilometer PC não deve estar activo durante este processo!"
        Me.lbl_MobilePC.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pic_PPC
        '
        Me.pic_PPC.Image = CType(resources.GetObject("pic_PPC.Image"), System.Drawing.Image)
        Me.pic_PPC.Location = New System.Drawing.Point(176, 199)
        Me.pic_PPC.Size = New System.Drawing.Size(32, 32)
        Me.pic_PPC.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'pic_Sync
        '
        Me.pic_Sync.Image = CType(resources.GetObject("pic_Sync.Image"), System.Drawing.Image)
        Me.pic_Sync.Location = New System.Drawing.Point(2, 6)
        Me.pic_Sync.Size = New System.Drawing.Size(32, 32)
        Me.pic_Sync.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'lbl_InfoDelPPC
        '
        Me.lbl_InfoDelPPC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_InfoDelPPC.Location = New System.Drawing.Point(39, 154)
        Me.lbl_InfoDelPPC.Size = New System.Drawing.Size(201, 32)
        Me.lbl_InfoDelPPC.Text = "Apagar registos no Pocket PC"
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        '
        'F_Sincronizacao
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 300)
        Me.Controls.Add(Me.pnl_Principal)
        Me.Controls.Add(Me.lbl_BD)
        Me.Controls.Add(Me.lbl_Info)
        Me.Controls.Add(Me.lbl_Servidor)
        Me.Controls.Add(Me.txb_BaseDados)
        Me.Controls.Add(Me.bt_Connect)
        Me.Controls.Add(Me.lbl_InfoBD)
        Me.Controls.Add(Me.txb_Servidor)
        Me.ToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(Me.ToolBar)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Sincronizar"

    End Sub

End Class
