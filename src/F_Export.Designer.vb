<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Export
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lbl_Info As System.Windows.Forms.Label
    Friend WithEvents bt_Next As System.Windows.Forms.Button
    Friend WithEvents bt_Prev As System.Windows.Forms.Button
    Friend WithEvents pnl_Mensagens As System.Windows.Forms.Panel
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lbl_Unidades As System.Windows.Forms.Label
    Friend WithEvents lbl_Dados As System.Windows.Forms.Label
    Friend WithEvents pnl_Parametros As System.Windows.Forms.Panel
    Friend WithEvents lbl_Formato As System.Windows.Forms.Label
    Friend WithEvents cmb_Odometro As System.Windows.Forms.ComboBox
    Friend WithEvents cmb_Quant As System.Windows.Forms.ComboBox
    Friend WithEvents txb_Separador As System.Windows.Forms.TextBox
    Friend WithEvents txb_Formato As System.Windows.Forms.TextBox
    Friend WithEvents chk_Revisoes As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Veiculos As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Abastecimentos As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Desloc As System.Windows.Forms.CheckBox
    Friend WithEvents cmb_Limitador As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Limitador As System.Windows.Forms.Label
    Friend WithEvents cmb_Separador As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Separador As System.Windows.Forms.Label
    Friend WithEvents cmb_Formato As System.Windows.Forms.ComboBox
    Friend WithEvents chk_AddData As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents bt_Terminar As System.Windows.Forms.Button
    Friend WithEvents bt_Cancelar As System.Windows.Forms.Button
    Friend WithEvents lbl_Titulo As System.Windows.Forms.Label
    Friend WithEvents pnl_Formatos As System.Windows.Forms.Panel
    Friend WithEvents chk_Despesas As System.Windows.Forms.CheckBox
    Friend WithEvents bt_Fechar As System.Windows.Forms.Button

    'NOTA: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Export))
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lbl_Info = New System.Windows.Forms.Label
        Me.bt_Next = New System.Windows.Forms.Button
        Me.bt_Prev = New System.Windows.Forms.Button
        Me.pnl_Mensagens = New System.Windows.Forms.Panel
        Me.PBar = New System.Windows.Forms.ProgressBar
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.pnl_Parametros = New System.Windows.Forms.Panel
        Me.chk_Despesas = New System.Windows.Forms.CheckBox
        Me.chk_Desloc = New System.Windows.Forms.CheckBox
        Me.chk_Abastecimentos = New System.Windows.Forms.CheckBox
        Me.chk_Veiculos = New System.Windows.Forms.CheckBox
        Me.chk_Revisoes = New System.Windows.Forms.CheckBox
        Me.cmb_Quant = New System.Windows.Forms.ComboBox
        Me.cmb_Odometro = New System.Windows.Forms.ComboBox
        Me.lbl_Dados = New System.Windows.Forms.Label
        Me.lbl_Unidades = New System.Windows.Forms.Label
        Me.txb_Formato = New System.Windows.Forms.TextBox
        Me.txb_Separador = New System.Windows.Forms.TextBox
        Me.cmb_Limitador = New System.Windows.Forms.ComboBox
        Me.cmb_Separador = New System.Windows.Forms.ComboBox
        Me.lbl_Separador = New System.Windows.Forms.Label
        Me.cmb_Formato = New System.Windows.Forms.ComboBox
        Me.lbl_Formato = New System.Windows.Forms.Label
        Me.lbl_Titulo = New System.Windows.Forms.Label
        Me.lbl_Limitador = New System.Windows.Forms.Label
        Me.chk_AddData = New System.Windows.Forms.CheckBox
        Me.bt_Terminar = New System.Windows.Forms.Button
        Me.bt_Cancelar = New System.Windows.Forms.Button
        Me.pnl_Formatos = New System.Windows.Forms.Panel
        Me.bt_Fechar = New System.Windows.Forms.Button
        '
        'lbl_Info
        '
        Me.lbl_Info.Location = New System.Drawing.Point(15, 8)
        Me.lbl_Info.Size = New System.Drawing.Size(218, 167)
        Me.lbl_Info.Text = "info..."
        '
        'bt_Next
        '
        Me.bt_Next.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.bt_Next.Location = New System.Drawing.Point(165, 243)
        Me.bt_Next.Size = New System.Drawing.Size(69, 22)
        Me.bt_Next.Text = "Seguinte >"
        '
        'bt_Prev
        '
        Me.bt_Prev.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.bt_Prev.Location = New System.Drawing.Point(85, 243)
        Me.bt_Prev.Size = New System.Drawing.Size(69, 22)
        Me.bt_Prev.Text = "< Anterior"
        '
        'pnl_Mensagens
        '
        Me.pnl_Mensagens.Controls.Add(Me.PBar)
        Me.pnl_Mensagens.Controls.Add(Me.lbl_Info)
        Me.pnl_Mensagens.Location = New System.Drawing.Point(0, 36)
        Me.pnl_Mensagens.Size = New System.Drawing.Size(240, 211)
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(5, 182)
        Me.PBar.Size = New System.Drawing.Size(229, 16)
        Me.PBar.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(2, 1)
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        '
        'pnl_Parametros
        '
        Me.pnl_Parametros.Controls.Add(Me.chk_Despesas)
        Me.pnl_Parametros.Controls.Add(Me.chk_Desloc)
        Me.pnl_Parametros.Controls.Add(Me.chk_Abastecimentos)
        Me.pnl_Parametros.Controls.Add(Me.chk_Veiculos)
        Me.pnl_Parametros.Controls.Add(Me.chk_Revisoes)
        Me.pnl_Parametros.Controls.Add(Me.cmb_Quant)
        Me.pnl_Parametros.Controls.Add(Me.cmb_Odometro)
        Me.pnl_Parametros.Controls.Add(Me.lbl_Dados)
        Me.pnl_Parametros.Controls.Add(Me.lbl_Unidades)
        Me.pnl_Parametros.Location = New System.Drawing.Point(0, 36)
        Me.pnl_Parametros.Size = New System.Drawing.Size(240, 198)
        '
        'chk_Despesas
        '
        Me.chk_Despesas.Checked = True
        Me.chk_Despesas.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Despesas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Despesas.Location = New System.Drawing.Point(45, 122)
        Me.chk_Despesas.Size = New System.Drawing.Size(179, 20)
        Me.chk_Despesas.Text = "Despesas"
        '
        'chk_Desloc
        '
        Me.chk_Desloc.Checked = True
        Me.chk_Desloc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Desloc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Desloc.Location = New System.Drawing.Point(45, 50)
        Me.chk_Desloc.Size = New System.Drawing.Size(179, 20)
        Me.chk_Desloc.Text = "Deslocações"
        '
        'chk_Abastecimentos
        '
        Me.chk_Abastecimentos.Checked = True
        Me.chk_Abastecimentos.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Abastecimentos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Abastecimentos.Location = New System.Drawing.Point(45, 74)
        Me.chk_Abastecimentos.Size = New System.Drawing.Size(179, 20)
        Me.chk_Abastecimentos.Text = "Abastecimentos"
        '
        'chk_Veiculos
        '
        Me.chk_Veiculos.Checked = True
        Me.chk_Veiculos.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Veiculos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Veiculos.Location = New System.Drawing.Point(45, 26)
        Me.chk_Veiculos.Size = New System.Drawing.Size(179, 20)
        Me.chk_Veiculos.Text = "Veículos"
        '
        'chk_Revisoes
        '
        Me.chk_Revisoes.Checked = True
        Me.chk_Revisoes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Revisoes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chk_Revisoes.Location = New System.Drawing.Point(45, 98)
        Me.chk_Revisoes.Size = New System.Drawing.Size(179, 20)
        Me.chk_Revisoes.Text = "Revisões"
        '
        'cmb_Quant
        '
        Me.cmb_Quant.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Quant.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Quant.Location = New System.Drawing.Point(45, 164)
        Me.cmb_Quant.Size = New System.Drawing.Size(45, 23)
        '
        'cmb_Odometro
        '
        Me.cmb_Odometro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Odometro.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Odometro.Location = New System.Drawing.Point(101, 164)
        Me.cmb_Odometro.Size = New System.Drawing.Size(47, 23)
        '
        'lbl_Dados
        '
        Me.lbl_Dados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Dados.Location = New System.Drawing.Point(8, 8)
        Me.lbl_Dados.Size = New System.Drawing.Size(144, 14)
        Me.lbl_Dados.Text = "Dados a exportar:"
        '
        'lbl_Unidades
        '
        Me.lbl_Unidades.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Unidades.Location = New System.Drawing.Point(8, 146)
        Me.lbl_Unidades.Size = New System.Drawing.Size(144, 14)
        Me.lbl_Unidades.Text = "Unidades:"
        '
        'txb_Formato
        '
        Me.txb_Formato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Formato.Location = New System.Drawing.Point(134, 28)
        Me.txb_Formato.MaxLength = 3
        Me.txb_Formato.Size = New System.Drawing.Size(35, 21)
        Me.txb_Formato.Text = ""
        Me.txb_Formato.Visible = False
        '
        'txb_Separador
        '
        Me.txb_Separador.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_Separador.Location = New System.Drawing.Point(134, 75)
        Me.txb_Separador.MaxLength = 1
        Me.txb_Separador.Size = New System.Drawing.Size(22, 21)
        Me.txb_Separador.Text = ""
        Me.txb_Separador.Visible = False
        '
        'cmb_Limitador
        '
        Me.cmb_Limitador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Limitador.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Limitador.Location = New System.Drawing.Point(45, 122)
        Me.cmb_Limitador.Size = New System.Drawing.Size(86, 23)
        '
        'cmb_Separador
        '
        Me.cmb_Separador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Separador.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Separador.Location = New System.Drawing.Point(45, 75)
        Me.cmb_Separador.Size = New System.Drawing.Size(86, 23)
        '
        'lbl_Separador
        '
        Me.lbl_Separador.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Separador.Location = New System.Drawing.Point(8, 55)
        Me.lbl_Separador.Size = New System.Drawing.Size(208, 14)
        Me.lbl_Separador.Text = "Separador de Campos:"
        '
        'cmb_Formato
        '
        Me.cmb_Formato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Formato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmb_Formato.Location = New System.Drawing.Point(45, 28)
        Me.cmb_Formato.Size = New System.Drawing.Size(86, 23)
        '
        'lbl_Formato
        '
        Me.lbl_Formato.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Formato.Location = New System.Drawing.Point(8, 8)
        Me.lbl_Formato.Size = New System.Drawing.Size(72, 14)
        Me.lbl_Formato.Text = "Formato:"
        '
        'lbl_Titulo
        '
        Me.lbl_Titulo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbl_Titulo.Location = New System.Drawing.Point(38, 6)
        Me.lbl_Titulo.Size = New System.Drawing.Size(200, 32)
        Me.lbl_Titulo.Text = "Bem-vindo ao Assistente de Exportação"
        Me.lbl_Titulo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbl_Limitador
        '
        Me.lbl_Limitador.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Limitador.Location = New System.Drawing.Point(8, 102)
        Me.lbl_Limitador.Size = New System.Drawing.Size(200, 14)
        Me.lbl_Limitador.Text = "Limitador de texto:"
        '
        'chk_AddData
        '
        Me.chk_AddData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
        Me.chk_AddData.Location = New System.Drawing.Point(10, 158)
        Me.chk_AddData.Size = New System.Drawing.Size(223, 23)
        Me.chk_AddData.Text = "Adicionar data ao nome dos ficheiros"
        '
        'bt_Terminar
        '
        Me.bt_Terminar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.bt_Terminar.Location = New System.Drawing.Point(165, 243)
        Me.bt_Terminar.Size = New System.Drawing.Size(69, 22)
        Me.bt_Terminar.Text = "Terminar"
        Me.bt_Terminar.Visible = False
        '
        'bt_Cancelar
        '
        Me.bt_Cancelar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.bt_Cancelar.Location = New System.Drawing.Point(5, 243)
        Me.bt_Cancelar.Size = New System.Drawing.Size(69, 22)
        Me.bt_Cancelar.Text = "Cancelar"
        '
        'pnl_Formatos
        '
        Me.pnl_Formatos.Controls.Add(Me.chk_AddData)
        Me.pnl_Formatos.Controls.Add(Me.txb_Formato)
        Me.pnl_Formatos.Controls.Add(Me.cmb_Limitador)
        Me.pnl_Formatos.Controls.Add(Me.cmb_Separador)
        Me.pnl_Formatos.Controls.Add(Me.cmb_Formato)
        Me.pnl_Formatos.Controls.Add(Me.lbl_Separador)
        Me.pnl_Formatos.Controls.Add(Me.lbl_Limitador)
        Me.pnl_Formatos.Controls.Add(Me.txb_Separador)
        Me.pnl_Formatos.Controls.Add(Me.lbl_Formato)
        Me.pnl_Formatos.Location = New System.Drawing.Point(0, 36)
        Me.pnl_Formatos.Size = New System.Drawing.Size(240, 246)
        '
        'bt_Fechar
        '
        Me.bt_Fechar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        Me.bt_Fechar.Location = New System.Drawing.Point(165, 243)
        Me.bt_Fechar.Size = New System.Drawing.Size(69, 22)
        Me.bt_Fechar.Text = "Fechar"
        Me.bt_Fechar.Visible = False
        '
        'F_Export
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 298)
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.bt_Fechar)
        Me.Controls.Add(Me.bt_Cancelar)
        Me.Controls.Add(Me.bt_Terminar)
        Me.Controls.Add(Me.bt_Prev)
        Me.Controls.Add(Me.bt_Next)
        Me.Controls.Add(Me.lbl_Titulo)
        Me.Controls.Add(Me.pnl_Formatos)
        Me.Controls.Add(Me.pnl_Parametros)
        Me.Controls.Add(Me.pnl_Mensagens)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Exportação de Dados"

    End Sub

End Class
