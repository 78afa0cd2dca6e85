<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class F_Idiomas
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents pic_GR As System.Windows.Forms.PictureBox
    Friend WithEvents pic_IT As System.Windows.Forms.PictureBox
    Friend WithEvents pic_UK As System.Windows.Forms.PictureBox
    Friend WithEvents pic_FR As System.Windows.Forms.PictureBox
    Friend WithEvents pic_PT As System.Windows.Forms.PictureBox
    Friend WithEvents pic_ES As System.Windows.Forms.PictureBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lbl_Form As System.Windows.Forms.Label


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(F_Idiomas))
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.pic_GR = New System.Windows.Forms.PictureBox
        Me.pic_IT = New System.Windows.Forms.PictureBox
        Me.pic_UK = New System.Windows.Forms.PictureBox
        Me.pic_FR = New System.Windows.Forms.PictureBox
        Me.pic_PT = New System.Windows.Forms.PictureBox
        Me.pic_ES = New System.Windows.Forms.PictureBox
        Me.lbl_Form = New System.Windows.Forms.Label
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label16.Location = New System.Drawing.Point(128, 237)
        Me.Label16.Size = New System.Drawing.Size(80, 15)
        Me.Label16.Text = "Italiano"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label15.Location = New System.Drawing.Point(32, 237)
        Me.Label15.Size = New System.Drawing.Size(80, 15)
        Me.Label15.Text = "Deutsch"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label14.Location = New System.Drawing.Point(128, 157)
        Me.Label14.Size = New System.Drawing.Size(80, 15)
        Me.Label14.Text = "Français"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label13.Location = New System.Drawing.Point(32, 157)
        Me.Label13.Size = New System.Drawing.Size(80, 15)
        Me.Label13.Text = "English"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label17.Location = New System.Drawing.Point(128, 80)
        Me.Label17.Size = New System.Drawing.Size(80, 15)
        Me.Label17.Text = "Español"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label18.Location = New System.Drawing.Point(32, 80)
        Me.Label18.Size = New System.Drawing.Size(80, 15)
        Me.Label18.Text = "Português"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pic_GR
        '
        Me.pic_GR.Image = CType(resources.GetObject("pic_GR.Image"), System.Drawing.Image)
        Me.pic_GR.Location = New System.Drawing.Point(48, 197)
        Me.pic_GR.Size = New System.Drawing.Size(46, 37)
        '
        'pic_IT
        '
        Me.pic_IT.Image = CType(resources.GetObject("pic_IT.Image"), System.Drawing.Image)
        Me.pic_IT.Location = New System.Drawing.Point(144, 197)
        Me.pic_IT.Size = New System.Drawing.Size(46, 37)
        '
        'pic_UK
        '
        Me.pic_UK.Image = CType(resources.GetObject("pic_UK.Image"), System.Drawing.Image)
        Me.pic_UK.Location = New System.Drawing.Point(48, 118)
        Me.pic_UK.Size = New System.Drawing.Size(46, 37)
        '
        'pic_FR
        '
        Me.pic_FR.Image = CType(resources.GetObject("pic_FR.Image"), System.Drawing.Image)
        Me.pic_FR.Location = New System.Drawing.Point(144, 118)
        Me.pic_FR.Size = New System.Drawing.Size(46, 37)
        '
        'pic_PT
        '
        Me.pic_PT.Image = CType(resources.GetObject("pic_PT.Image"), System.Drawing.Image)
        Me.pic_PT.Location = New System.Drawing.Point(48, 40)
        Me.pic_PT.Size = New System.Drawing.Size(46, 37)
        '
        'pic_ES
        '
        Me.pic_ES.Image = CType(resources.GetObject("pic_ES.Image"), System.Drawing.Image)
        Me.pic_ES.Location = New System.Drawing.Point(144, 40)
        Me.pic_ES.Size = New System.Drawing.Size(46, 37)
        '
        'lbl_Form
        '
        Me.lbl_Form.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lbl_Form.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Form.Location = New System.Drawing.Point(0, 6)
        Me.lbl_Form.Size = New System.Drawing.Size(240, 19)
        Me.lbl_Form.Text = "Idiomas"
        Me.lbl_Form.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.Add(Me.MenuItem1)
        '
        'MenuItem1
        '
        Me.MenuItem1.Enabled = False
        Me.MenuItem1.Text = ""
        '
        'F_Idiomas
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(240, 275)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.pic_GR)
        Me.Controls.Add(Me.pic_IT)
        Me.Controls.Add(Me.pic_UK)
        Me.Controls.Add(Me.pic_FR)
        Me.Controls.Add(Me.pic_PT)
        Me.Controls.Add(Me.pic_ES)
        Me.Controls.Add(Me.lbl_Form)
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Idiomas"

    End Sub

End Class
