' A language-picker form. Clicking a flag asks for confirmation, sets M_Principal.AppIdioma to
' that flag's language code, saves it to App_Config over the shared RenvotiaDBCE connection,
' retitles itself and closes. ChangeForm becomes True only after a successful save, and stays
' False on refusal, cancel or error.
Option Explicit On
Public Class F_Idiomas

    Friend ChangeForm As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub pics_Idiomas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_ES.MouseDown, pic_FR.MouseDown, pic_GR.MouseDown, pic_IT.MouseDown, pic_PT.MouseDown, pic_UK.MouseDown

        ' Only the Portuguese and UK flags get past this check; any other flag shows the
        ' "_IdiomaInd" message and changes nothing.
        If (Not sender Is pic_PT) And (Not sender Is pic_UK) Then
            MsgBox(M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_IdiomaInd"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If MsgBox(M_Principal.LoadResGlobal.GetString(M_Principal.AppIdioma & "_MudarIdioma"), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then

            M_FuncoesGerais.ShowWaitCursor(True)

            ' AppIdioma is set before the save, so it keeps the new code even if the update
            ' throws.
            If sender Is pic_PT Then
                M_Principal.AppIdioma = "pt"

            ElseIf sender Is pic_UK Then
                M_Principal.AppIdioma = "en"

            ElseIf sender Is pic_GR Then
                M_Principal.AppIdioma = "de"

            ElseIf sender Is pic_ES Then
                M_Principal.AppIdioma = "es"

            ElseIf sender Is pic_IT Then
                M_Principal.AppIdioma = "it"

            ElseIf sender Is pic_FR Then
                M_Principal.AppIdioma = "fr"

            End If

            Try

                If M_Principal.RenvotiaDBCE.State = ConnectionState.Closed Then M_Principal.RenvotiaDBCE.Open()
                ' The update has no WHERE clause, so it writes every App_Config row and sets upd
                ' to 1.
                Using cmd As New System.Data.SqlServerCe.SqlCeCommand("UPDATE App_Config SET AppCon_Idioma= @idioma, upd=1", M_Principal.RenvotiaDBCE)
                    cmd.Parameters.AddWithValue("@idioma", M_Principal.AppIdioma)
                    cmd.ExecuteNonQuery()
                End Using

                ' The lookup uses the new code, so picking UK reads "en_Idioma".
                Me.Text = M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Idioma")
                lbl_Form.Text = Me.Text
                ChangeForm = True
                Me.Close()

            Catch ex As System.Data.SqlServerCe.SqlCeException
                MsgBox(ex.NativeError & " - " & ex.Message & Chr(10) & Chr(10) & ex.Source, MsgBoxStyle.Critical)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                ' This runs after success or failure, closing the connection and restoring the
                ' cursor.
                M_Principal.RenvotiaDBCE.Close()
                M_FuncoesGerais.ShowWaitCursor(False)
            End Try

        End If

    End Sub

    Private Sub F_Idiomas_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = M_Principal.LoadResGeral.GetString(M_Principal.AppIdioma & "_Idioma")
        lbl_Form.Text = Me.Text
    End Sub
End Class
