''' <summary>
''' Shows the registration details (product, activation and device IDs, owner and company) with
''' labels and the activation image chosen by the current language setting. Clicking the image opens
''' the serial-number dialog only while the product is not yet activated, then refreshes the ID
''' labels from the shared globals.
''' </summary>
Public Class F_Registo
    Inherits System.Windows.Forms.Form

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Private Sub F_Registo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.lbl_ProdId.Text = gProdID
        Me.lbl_ActiveID.Text = M_Principal.gActiveID
        Me.lbl_PPCID.Text = CalcularID()
        Me.lbl_Owner.Text = Owner_Info
        Me.lbl_Empresa.Text = Owner_Empresa

        ' The image resource name is built from the language code, so each language needs its own
        ' embedded JPEG under this name.
        Me.pic_Activar.Image = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("KilometerPPC.bt_activar_" & AppIdioma & ".jpg"))

        Me.lbl_App.Text = "Kilometer"
        Me.lbl_Versao.Text = "v2.1.0"

        lbl_Licence.Text = LoadResGlobal.GetString(AppIdioma & "_Lic")
        Label1.Text = LoadResGlobal.GetString(AppIdioma & "_ProdID") & ":"

        Label2.Text = LoadResGlobal.GetString(AppIdioma & "_PPCID") & ":"
        Label3.Text = LoadResGlobal.GetString(AppIdioma & "_ActivID") & ":"

        'Titulo da Janela

        Me.Text = "Kilometer v2.1"
    End Sub

    Private Sub pic_Activar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_Activar.Click

        ' Any activation ID other than "-" counts as already activated, so the dialog is refused.
        If ((gActiveID <> "-")) Then
            MsgBox(LoadResGlobal.GetString(AppIdioma & "_FoiActive"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        M_FuncoesGerais.ShowWaitCursor(True)
        Dim FRM_SerialNum As New F_SerialNum

        FRM_SerialNum.Iniform()

        M_FuncoesGerais.ShowWaitCursor(False)

        FRM_SerialNum.ShowDialog()

        ' The modal dialog may have changed these globals, so the labels are re-read once it
        ' closes.
        Me.lbl_ProdId.Text = gProdID
        Me.lbl_ActiveID.Text = gActiveID

    End Sub
End Class
