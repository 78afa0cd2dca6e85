Partial Class F_Desloc
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents bt_First As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Prev As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Next As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Last As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Sep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_New As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Save As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Delete As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Sep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Cancelar As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Ajuda As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Ok As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Cancel As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Pesquisar As System.Windows.Forms.ToolBarButton
    Friend WithEvents lbl_TotalReg As System.Windows.Forms.Label
    Friend WithEvents lbl_Veic As System.Windows.Forms.Label
    Friend WithEvents pnl_Grelha As System.Windows.Forms.Panel
    Friend WithEvents dGrid As System.Windows.Forms.DataGrid
    Friend WithEvents lbl_Veiculo As System.Windows.Forms.Label
    Friend WithEvents lbl_odom As System.Windows.Forms.Label
    Friend WithEvents lbl_OdomFim As System.Windows.Forms.Label
    Friend WithEvents lbl_Viagem As System.Windows.Forms.Label
    Friend WithEvents txb_Viagem As System.Windows.Forms.TextBox
    Friend WithEvents UpDown_HoraIni As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDown_HoraFim As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDown_MinFim As System.Windows.Forms.NumericUpDown
    Friend WithEvents UpDown_MinIni As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbl_DataIni As System.Windows.Forms.Label
    Friend WithEvents lbl_DataFim As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents bt_Up As System.Windows.Forms.ToolBarButton
    Friend WithEvents bt_Down As System.Windows.Forms.ToolBarButton
    Friend WithEvents pic_SearchMode As System.Windows.Forms.PictureBox
    Friend WithEvents chk_Data As System.Windows.Forms.CheckBox
    Friend WithEvents bt_Despesas As System.Windows.Forms.PictureBox

End Class
