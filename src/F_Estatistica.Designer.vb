Partial Class F_Estatistica
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lbl_Veiculo As System.Windows.Forms.Label
    Friend WithEvents cmb_Veiculo As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Veic As System.Windows.Forms.Label
    Friend WithEvents txb_OdomUlt As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Odometro As System.Windows.Forms.Label
    Friend WithEvents lbl_Quant As System.Windows.Forms.Label
    Friend WithEvents txb_OdomTot As System.Windows.Forms.TextBox
    Friend WithEvents txb_QuantTot As System.Windows.Forms.TextBox
    Friend WithEvents txb_QuantUlt As System.Windows.Forms.TextBox
    Friend WithEvents txb_ConsTot As System.Windows.Forms.TextBox
    Friend WithEvents txb_ConsUlt As System.Windows.Forms.TextBox
    Friend WithEvents txb_ValorTot As System.Windows.Forms.TextBox
    Friend WithEvents txb_ValorUlt As System.Windows.Forms.TextBox
    Friend WithEvents txb_TotalTot As System.Windows.Forms.TextBox
    Friend WithEvents txb_TotalUlt As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lbl_Gal As System.Windows.Forms.Label
    Friend WithEvents lbl_lit As System.Windows.Forms.Label
    Friend WithEvents lbl_Odom As System.Windows.Forms.Label
    Friend WithEvents lbl_DataActual As System.Windows.Forms.Label
    Friend WithEvents lbl_UltimoAbastec As System.Windows.Forms.Label
    Friend WithEvents lbl_Consumo As System.Windows.Forms.Label
    Friend WithEvents lbl_Valor As System.Windows.Forms.Label
    Friend WithEvents lbl_Valor100 As System.Windows.Forms.Label
    Friend WithEvents lbl_SemAbastec As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.InPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.lbl_Veiculo = New System.Windows.Forms.Label
        Me.cmb_Veiculo = New System.Windows.Forms.ComboBox
        Me.lbl_Veic = New System.Windows.Forms.Label
        Me.txb_OdomUlt = New System.Windows.Forms.TextBox
        Me.lbl_DataActual = New System.Windows.Forms.Label
        Me.lbl_UltimoAbastec = New System.Windows.Forms.Label
        Me.lbl_Odometro = New System.Windows.Forms.Label
        Me.lbl_Quant = New System.Windows.Forms.Label
        Me.lbl_Consumo = New System.Windows.Forms.Label
        Me.lbl_Valor = New System.Windows.Forms.Label
        Me.lbl_Valor100 = New System.Windows.Forms.Label
        Me.txb_OdomTot = New System.Windows.Forms.TextBox
        Me.txb_QuantTot = New System.Windows.Forms.TextBox
        Me.txb_QuantUlt = New System.Windows.Forms.TextBox
        Me.txb_ConsTot = New System.Windows.Forms.TextBox
        Me.txb_ConsUlt = New System.Windows.Forms.TextBox
        Me.txb_ValorTot = New System.Windows.Forms.TextBox
        Me.txb_ValorUlt = New System.Windows.Forms.TextBox
        Me.txb_TotalTot = New System.Windows.Forms.TextBox
        Me.txb_TotalUlt = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lbl_Gal = New System.Windows.Forms.Label
        Me.lbl_lit = New System.Windows.Forms.Label
        Me.lbl_Odom = New System.Windows.Forms.Label
        Me.lbl_SemAbastec = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        '
        'lbl_Veiculo
        '
        Me.lbl_Veiculo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veiculo.Location = New System.Drawing.Point(0, 27)
        Me.lbl_Veiculo.Size = New System.Drawing.Size(232, 16)
        Me.lbl_Veiculo.Text = "carro"
        Me.lbl_Veiculo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmb_Veiculo
        '
        Me.cmb_Veiculo.Location = New System.Drawing.Point(83, 3)
        Me.cmb_Veiculo.Size = New System.Drawing.Size(102, 21)
        '
        'lbl_Veic
        '
        Me.lbl_Veic.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Veic.Location = New System.Drawing.Point(21, 5)
        Me.lbl_Veic.Size = New System.Drawing.Size(60, 16)
        Me.lbl_Veic.Text = "Veículo:"
        Me.lbl_Veic.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_OdomUlt
        '
        Me.txb_OdomUlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_OdomUlt.Location = New System.Drawing.Point(83, 74)
        Me.txb_OdomUlt.MaxLength = 7
        Me.txb_OdomUlt.ReadOnly = True
        Me.txb_OdomUlt.Size = New System.Drawing.Size(61, 21)
        Me.txb_OdomUlt.Text = ""
        Me.txb_OdomUlt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_DataActual
        '
        Me.lbl_DataActual.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lbl_DataActual.ForeColor = System.Drawing.Color.Green
        Me.lbl_DataActual.Location = New System.Drawing.Point(162, 51)
        Me.lbl_DataActual.Size = New System.Drawing.Size(72, 17)
        Me.lbl_DataActual.Text = "Aujourd' hui"
        '
        'lbl_UltimoAbastec
        '
        Me.lbl_UltimoAbastec.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic)
        Me.lbl_UltimoAbastec.ForeColor = System.Drawing.Color.Green
        Me.lbl_UltimoAbastec.Location = New System.Drawing.Point(60, 51)
        Me.lbl_UltimoAbastec.Size = New System.Drawing.Size(99, 15)
        Me.lbl_UltimoAbastec.Text = "Dernière approv."
        Me.lbl_UltimoAbastec.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbl_Odometro
        '
        Me.lbl_Odometro.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Odometro.ForeColor = System.Drawing.Color.Black
        Me.lbl_Odometro.Location = New System.Drawing.Point(-1, 76)
        Me.lbl_Odometro.Size = New System.Drawing.Size(82, 17)
        Me.lbl_Odometro.Text = "Odómetro"
        Me.lbl_Odometro.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Quant
        '
        Me.lbl_Quant.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Quant.ForeColor = System.Drawing.Color.Black
        Me.lbl_Quant.Location = New System.Drawing.Point(-1, 110)
        Me.lbl_Quant.Size = New System.Drawing.Size(82, 17)
        Me.lbl_Quant.Text = "Quant."
        Me.lbl_Quant.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Consumo
        '
        Me.lbl_Consumo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Consumo.ForeColor = System.Drawing.Color.Black
        Me.lbl_Consumo.Location = New System.Drawing.Point(-7, 142)
        Me.lbl_Consumo.Size = New System.Drawing.Size(88, 17)
        Me.lbl_Consumo.Text = "Consumption"
        Me.lbl_Consumo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Valor
        '
        Me.lbl_Valor.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Valor.ForeColor = System.Drawing.Color.Black
        Me.lbl_Valor.Location = New System.Drawing.Point(-1, 178)
        Me.lbl_Valor.Size = New System.Drawing.Size(82, 17)
        Me.lbl_Valor.Text = "Valor Pago"
        Me.lbl_Valor.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_Valor100
        '
        Me.lbl_Valor100.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lbl_Valor100.ForeColor = System.Drawing.Color.Black
        Me.lbl_Valor100.Location = New System.Drawing.Point(-1, 210)
        Me.lbl_Valor100.Size = New System.Drawing.Size(82, 17)
        Me.lbl_Valor100.Text = "Valor Pago"
        Me.lbl_Valor100.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txb_OdomTot
        '
        Me.txb_OdomTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_OdomTot.Location = New System.Drawing.Point(159, 74)
        Me.txb_OdomTot.MaxLength = 7
        Me.txb_OdomTot.ReadOnly = True
        Me.txb_OdomTot.Size = New System.Drawing.Size(61, 21)
        Me.txb_OdomTot.Text = ""
        Me.txb_OdomTot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_QuantTot
        '
        Me.txb_QuantTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_QuantTot.Location = New System.Drawing.Point(159, 108)
        Me.txb_QuantTot.MaxLength = 7
        Me.txb_QuantTot.ReadOnly = True
        Me.txb_QuantTot.Size = New System.Drawing.Size(61, 21)
        Me.txb_QuantTot.Text = ""
        Me.txb_QuantTot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_QuantUlt
        '
        Me.txb_QuantUlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_QuantUlt.Location = New System.Drawing.Point(83, 108)
        Me.txb_QuantUlt.MaxLength = 7
        Me.txb_QuantUlt.ReadOnly = True
        Me.txb_QuantUlt.Size = New System.Drawing.Size(61, 21)
        Me.txb_QuantUlt.Text = ""
        Me.txb_QuantUlt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_ConsTot
        '
        Me.txb_ConsTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_ConsTot.Location = New System.Drawing.Point(159, 142)
        Me.txb_ConsTot.MaxLength = 7
        Me.txb_ConsTot.ReadOnly = True
        Me.txb_ConsTot.Size = New System.Drawing.Size(61, 21)
        Me.txb_ConsTot.Text = ""
        Me.txb_ConsTot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_ConsUlt
        '
        Me.txb_ConsUlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_ConsUlt.Location = New System.Drawing.Point(83, 142)
        Me.txb_ConsUlt.MaxLength = 7
        Me.txb_ConsUlt.ReadOnly = True
        Me.txb_ConsUlt.Size = New System.Drawing.Size(61, 21)
        Me.txb_ConsUlt.Text = ""
        Me.txb_ConsUlt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_ValorTot
        '
        Me.txb_ValorTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_ValorTot.Location = New System.Drawing.Point(159, 176)
        Me.txb_ValorTot.MaxLength = 7
        Me.txb_ValorTot.ReadOnly = True
        Me.txb_ValorTot.Size = New System.Drawing.Size(61, 21)
        Me.txb_ValorTot.Text = ""
        Me.txb_ValorTot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_ValorUlt
        '
        Me.txb_ValorUlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_ValorUlt.Location = New System.Drawing.Point(83, 176)
        Me.txb_ValorUlt.MaxLength = 7
        Me.txb_ValorUlt.ReadOnly = True
        Me.txb_ValorUlt.Size = New System.Drawing.Size(61, 21)
        Me.txb_ValorUlt.Text = ""
        Me.txb_ValorUlt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_TotalTot
        '
        Me.txb_TotalTot.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_TotalTot.Location = New System.Drawing.Point(159, 210)
        Me.txb_TotalTot.MaxLength = 7
        Me.txb_TotalTot.ReadOnly = True
        Me.txb_TotalTot.Size = New System.Drawing.Size(61, 21)
        Me.txb_TotalTot.Text = ""
        Me.txb_TotalTot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txb_TotalUlt
        '
        Me.txb_TotalUlt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txb_TotalUlt.Location = New System.Drawing.Point(83, 210)
        Me.txb_TotalUlt.MaxLength = 7
        Me.txb_TotalUlt.ReadOnly = True
        Me.txb_TotalUlt.Size = New System.Drawing.Size(61, 21)
        Me.txb_TotalUlt.Text = ""
        Me.txb_TotalUlt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(221, 212)
        Me.Label5.Size = New System.Drawing.Size(23, 17)
        Me.Label5.Text = "€"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(221, 178)
        Me.Label6.Size = New System.Drawing.Size(23, 17)
        Me.Label6.Text = "€"
        '
        'lbl_Gal
        '
        Me.lbl_Gal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Gal.ForeColor = System.Drawing.Color.Black
        Me.lbl_Gal.Location = New System.Drawing.Point(221, 144)
        Me.lbl_Gal.Size = New System.Drawing.Size(23, 17)
        Me.lbl_Gal.Text = "L"
        '
        'lbl_lit
        '
        Me.lbl_lit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_lit.ForeColor = System.Drawing.Color.Black
        Me.lbl_lit.Location = New System.Drawing.Point(221, 110)
        Me.lbl_lit.Size = New System.Drawing.Size(23, 17)
        Me.lbl_lit.Text = "L"
        '
        'lbl_Odom
        '
        Me.lbl_Odom.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_Odom.ForeColor = System.Drawing.Color.Black
        Me.lbl_Odom.Location = New System.Drawing.Point(221, 76)
        Me.lbl_Odom.Size = New System.Drawing.Size(23, 17)
        Me.lbl_Odom.Text = "Km"
        '
        'lbl_SemAbastec
        '
        Me.lbl_SemAbastec.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lbl_SemAbastec.ForeColor = System.Drawing.Color.Black
        Me.lbl_SemAbastec.Location = New System.Drawing.Point(3, 243)
        Me.lbl_SemAbastec.Size = New System.Drawing.Size(229, 31)
        Me.lbl_SemAbastec.Text = "Não existem registos de Abastecimentos."
        Me.lbl_SemAbastec.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lbl_SemAbastec.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(49, 156)
        Me.Label1.Size = New System.Drawing.Size(32, 17)
        Me.Label1.Text = "(100)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(49, 226)
        Me.Label2.Size = New System.Drawing.Size(32, 17)
        Me.Label2.Text = "(100)"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'F_Estatistica
        '
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.ClientSize = New System.Drawing.Size(234, 298)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbl_UltimoAbastec)
        Me.Controls.Add(Me.lbl_SemAbastec)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lbl_Gal)
        Me.Controls.Add(Me.lbl_lit)
        Me.Controls.Add(Me.lbl_Odom)
        Me.Controls.Add(Me.txb_TotalTot)
        Me.Controls.Add(Me.txb_TotalUlt)
        Me.Controls.Add(Me.txb_ValorTot)
        Me.Controls.Add(Me.txb_ValorUlt)
        Me.Controls.Add(Me.txb_ConsTot)
        Me.Controls.Add(Me.txb_ConsUlt)
        Me.Controls.Add(Me.txb_QuantTot)
        Me.Controls.Add(Me.txb_QuantUlt)
        Me.Controls.Add(Me.txb_OdomTot)
        Me.Controls.Add(Me.lbl_Valor100)
        Me.Controls.Add(Me.lbl_Valor)
        Me.Controls.Add(Me.lbl_Consumo)
        Me.Controls.Add(Me.lbl_Quant)
        Me.Controls.Add(Me.lbl_Odometro)
        Me.Controls.Add(Me.cmb_Veiculo)
        Me.Controls.Add(Me.lbl_Veic)
        Me.Controls.Add(Me.txb_OdomUlt)
        Me.Controls.Add(Me.lbl_Veiculo)
        Me.Controls.Add(Me.lbl_DataActual)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Text = "Estatísticas"

    End Sub

End Class
