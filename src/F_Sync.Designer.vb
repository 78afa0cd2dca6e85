Partial Class F_Sync
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lbl_Estado As System.Windows.Forms.Label
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl_Estado = New System.Windows.Forms.Label
        Me.PBar = New System.Windows.Forms.ProgressBar
        '
        'lbl_Estado
        '
        Me.lbl_Estado.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Estado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(79, Byte), Integer), CType(CType(143, Byte), Integer))
        Me.lbl_Estado.Location = New System.Drawing.Point(5, 8)
        Me.lbl_Estado.Size = New System.Drawing.Size(224, 32)
        Me.lbl_Estado.Text = "-"
        Me.lbl_Estado.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(5, 44)
        Me.PBar.Size = New System.Drawing.Size(224, 16)
        '
        'F_Sync
        '
        Me.ClientSize = New System.Drawing.Size(234, 68)
        Me.ControlBox = False
        Me.Controls.Add(Me.PBar)
        Me.Controls.Add(Me.lbl_Estado)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sync"

    End Sub

End Class
