Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Security.Cryptography
Partial Public Class F_Desloc

    Inherits System.Windows.Forms.Form

    Friend WithEvents pnl_Principal As System.Windows.Forms.Panel
    Friend WithEvents txb_Notas As System.Windows.Forms.TextBox
    Friend WithEvents txb_TotalKm As System.Windows.Forms.TextBox
    Friend WithEvents txb_FimKm As System.Windows.Forms.TextBox
    Friend WithEvents txb_IniKm As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Fim As System.Windows.Forms.Label
    Friend WithEvents lbl_Data2 As System.Windows.Forms.Label
    Friend WithEvents lbl_Hora As System.Windows.Forms.Label
    Friend WithEvents lbl_Inicio As System.Windows.Forms.Label
    Friend WithEvents lbl_h As System.Windows.Forms.Label
    Friend WithEvents lbl_mm As System.Windows.Forms.Label
    Friend WithEvents lbl_Hora2 As System.Windows.Forms.Label
    Friend WithEvents lbl_km2 As System.Windows.Forms.Label
    Friend WithEvents TableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents col_DataIni As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents col_ins As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents lbl_Obs As System.Windows.Forms.Label
    Friend WithEvents chk_Servico As System.Windows.Forms.CheckBox
    Friend WithEvents pic_Grelha As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Form As System.Windows.Forms.PictureBox
    Friend WithEvents pnl_Alteravel As System.Windows.Forms.Panel
    Friend WithEvents lbl_km As System.Windows.Forms.Label
    Friend WithEvents InPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents cMenu_Grid As System.Windows.Forms.ContextMenu
    Friend WithEvents mnu_Mostrar As System.Windows.Forms.MenuItem
    Friend WithEvents lbl_Data As System.Windows.Forms.Label
    Friend WithEvents cmb_Veiculo As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu

    Public LoadResLocal As System.Resources.ResourceManager

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The base name must match the embedded resource name in this assembly, or looking up
        ' strings by name will fail.
        LoadResLocal = New System.Resources.ResourceManager("KilometerPPC.F_DeslocRes", Me.GetType().Module.Assembly())

        ConfigToolbar()

        dtp_DataIni = New RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker

        ' InitializeComponent must run first, because the picker copies the designer label's
        ' Location and Size. Otherwise the label does not exist yet and the picker would land at
        ' the default position.
        With dtp_DataIni
            .Location = lbl_DataIni.Location
            .Size = lbl_DataIni.Size
        End With
        With lbl_DataIni
            ' The label is only a placeholder for the picker. Add the picker to the label's parent
            ' before removing the label, because after removal the label no longer reports that
            ' parent.
            .Parent.Controls.Add(dtp_DataIni)
            .Parent.Controls.Remove(lbl_DataIni)
        End With

        ' The format is set to custom after the picker is placed on the form, and the same is done
        ' for dtp_DataFim below. Both date pickers must stay configured alike.
        dtp_DataIni.Format = RenvotiaCF_Objs.Renvotia_DTPicker.DateTimePickerFormat.custom

        dtp_DataFim = New RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker

        With dtp_DataFim
            .Location = lbl_DataFim.Location
            .Size = lbl_DataFim.Size
        End With
        With lbl_DataFim
            .Parent.Controls.Add(dtp_DataFim)
            .Parent.Controls.Remove(lbl_DataFim)
        End With

        dtp_DataFim.Format = RenvotiaCF_Objs.Renvotia_DTPicker.DateTimePickerFormat.custom
    End Sub

    ''' <summary>
    ''' This only passes disposal to the base Form. Components that are not children of the form are
    ''' not released here.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#End Region
    'declaracao dos vars
    Private Const MainTable As String = "Deslocacoes"

    ''' <summary>
    ''' This is the key column of Deslocacoes. It must be in the select text used by Adp_Main so the
    ''' command builder can build update and delete commands.
    ''' </summary>
    Private MainTableKeys As String = "de_Cod"

    ''' <summary>
    ''' This text is appended to the query, so it must keep its leading ORDER BY. Sorting by
    ''' de_DataIni descending puts the newest trip first.
    ''' </summary>
    Private MainTableSort As String = "ORDER BY de_DataIni DESC"

    'Variável que controla a alteração da informação actual
    'se False, permite a alteração, se True avisa que precisa guardar
    Private InfoAlt As Boolean = False

    Private RegNovo As Boolean = False

    'Informação sobre qual o registo que está a ser mostrado
    Private RegNum As Integer = 0

    Private Dt_Main As New DataTable

    Private Adp_Main As New SqlCeDataAdapter

    ''' <summary>
    ''' This builder creates Adp_Main's insert, update and delete commands from its select command,
    ''' so it must be attached after that select command is set.
    ''' </summary>
    Private Bldr_Main As SqlCeCommandBuilder

    Private strAdp_Main As String

    'Esta data table está apenas relacionada com a Grid
    ''' <summary>
    ''' The grid view has its own table and adapter, separate from Dt_Main, so filling the grid does
    ''' not replace the record being edited.
    ''' </summary>
    Private Dt_Grid As New DataTable

    Private Adp_Grid As New SqlCeDataAdapter

    Private txb_Focused As TextBox

    Private Disparou As Boolean   'Variavel que imforma se já foi iniciada a execução do cmb_Veiculo_SelectedIndexChanged

    Private MostraReg As Boolean

    Private Odometro As Double

#Region " Grelha "

    Private ModoGrid As Boolean

    Private EmPesq As Boolean   'Variavel que informa se esta em modo de PESQUISA

    Private Filtro As String

#End Region

#Region " Controlos DataTimePicker "
    Private WithEvents dtp_DataIni As RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker
    Private WithEvents dtp_DataFim As RenvotiaCF_Objs.Renvotia_DTPicker.Q_DateTimePicker
#End Region

#Region " Rotatividade "
    Dim handler As DataGridEvenOddHandler
#End Region

End Class
