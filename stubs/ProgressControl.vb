' Stand-in for SynoVo.ProgressControl, the progress strip the program shows while it works.
' Written for this project: a label with the current step over a progress bar.
Imports System.Windows.Forms

Namespace SynoVo

    Public Class ProgressControl
        Inherits UserControl

        Private lbl_Texto As New Label
        Private pbr_Barra As New ProgressBar

        Public Sub New()
            Me.Size = New System.Drawing.Size(240, 40)
            lbl_Texto.SetBounds(0, 0, 240, 18)
            pbr_Barra.SetBounds(0, 20, 240, 18)
            Me.Controls.Add(lbl_Texto)
            Me.Controls.Add(pbr_Barra)
            Me.Visible = False
        End Sub

        ' Number of steps of the whole bar
        Public Property Ticks() As Integer
            Get
                Return pbr_Barra.Maximum
            End Get
            Set(ByVal Value As Integer)
                pbr_Barra.Maximum = Value
                pbr_Barra.Value = 0
            End Set
        End Property

        ' Advances one step and shows its text
        Public Sub NextPosition(ByVal Texto As String)
            If pbr_Barra.Value < pbr_Barra.Maximum Then pbr_Barra.Value += 1
            lbl_Texto.Text = Texto
            Me.BringToFront()
            Me.Refresh()
        End Sub

        Public Shadows Sub Close()
            Me.Hide()
        End Sub
    End Class

End Namespace
