''' <summary>
''' Shows fuel statistics for one chosen vehicle: distance, fuel quantity, consumption per 100
''' distance units and cost, both for the latest fill-up and for the vehicle's whole history.
''' Iniform fills the vehicle combo from the database. Form_Load applies localized captions and
''' clears the selection. Choosing a vehicle runs the selection handler, which queries the SQL CE
''' database and fills the text boxes. The App_Km and App_Ltr flags choose both the columns the
''' queries read and the unit captions FormIdiomas shows, so the two routines stay consistent.
''' </summary>
Public Class F_Estatistica

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        LoadResLocal = New Resources.ResourceManager("KilometerPPC.F_EstatisticaRes", Me.GetType().Module.Assembly)
    End Sub

    ''' <summary>
    ''' Holds this form's own string resources; FormIdiomas takes form-specific captions from it and
    ''' shared ones from LoadResGeral, so it must be created in the constructor before Load fires.
    ''' </summary>
    Public LoadResLocal As Resources.ResourceManager


    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormIdiomas()
        ' Clearing the selection fires SelectedIndexChanged, which with index -1 only empties the
        ' fields and the vehicle label.
        cmb_Veiculo.SelectedIndex = -1
        lbl_Veiculo.Text = ""
    End Sub


    ''' <summary>
    ''' Returns True only with two or more items, because the selection handler never computes
    ''' statistics for the last item, so a single item leaves nothing usable to pick.
    ''' </summary>
    Public Function Iniform() As Boolean
        CarregarComboGUID("Veiculos", cmb_Veiculo, "ve_Cod", "ve_Matricula", " del =0 ", False, "", "", "ve_Marca", "")
        If cmb_Veiculo.Items.Count > 1 Then
            Return True
        Else
            Return False
        End If
    End Function


    Private Sub LimpaForm()
        ' Errors while clearing any box are ignored so the remaining boxes are still emptied.
        On Error Resume Next
        txb_ConsTot.Text = ""
        txb_ConsUlt.Text = ""
        txb_OdomTot.Text = ""
        txb_OdomUlt.Text = ""
        txb_QuantTot.Text = ""
        txb_QuantUlt.Text = ""
        txb_TotalTot.Text = ""
        txb_TotalUlt.Text = ""
        txb_ValorUlt.Text = ""
        txb_ValorTot.Text = ""
    End Sub


    Private Sub cmb_Veiculo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_Veiculo.SelectedIndexChanged
        ' Picking the last item resets the selection to -1, which re-enters this handler; both the
        ' nested and the outer call then just clear the form.
        If cmb_Veiculo.SelectedIndex <> -1 AndAlso cmb_Veiculo.SelectedIndex = cmb_Veiculo.Items.Count - 1 Then cmb_Veiculo.SelectedIndex = -1
        LimpaForm()
        If cmb_Veiculo.SelectedIndex = -1 OrElse cmb_Veiculo.SelectedIndex = cmb_Veiculo.Items.Count - 1 Then
            lbl_Veiculo.Text = ""
        Else
            Dim c_AuxComb_Custo As String
            Dim c_ab_Litros As String
            Dim CustoComb, QuantUlt, QuantTot As Double
            Dim OdometroUlt, OdometroTot As Integer
            Dim DataActual As DateTime
            Dim OdometroUltAbast As Integer
            Dim OdometroPenAbast As Integer
            Dim app_Kms As String
            Dim c_ab_Km As String
            Dim c_veic_Km As String
            Dim ve_CodA As String
            ShowWaitCursor(True)
            ' The selected entry's code is the single @ve_Cod parameter reused by every query
            ' below.
            ve_CodA = CType(cmb_Veiculo.Items.Item(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString
            Dim dr As SqlServerCe.SqlCeDataReader
            Dim cmd As New SqlServerCe.SqlCeCommand("", RenvotiaDBCE)
            cmd.Parameters.AddWithValue("@ve_Cod", ve_CodA)
            Try
                If RenvotiaDBCE.State = ConnectionState.Closed Then RenvotiaDBCE.Open()
                cmd.CommandText = "SELECT ve_Marca + ' ' + ve_Modelo AS Carro FROM Veiculos WHERE Veiculos.del=0 AND ve_cod = @ve_Cod"
                lbl_Veiculo.Text = cmd.ExecuteScalar
                cmd.CommandText = "SELECT COUNT(1) FROM Abastecimentos WHERE del=0 AND ab_Veiculo = @ve_Cod"
                ' With no fill-ups the message is shown and the sub exits early; Finally still
                ' closes the connection.
                If cmd.ExecuteScalar = 0 Then
                    ShowWaitCursor(False)
                    lbl_SemAbastec.Visible = True
                    Exit Sub
                Else
                    lbl_SemAbastec.Visible = False
                End If
                If App_Km Then
                    app_Kms = "ve_Km"
                    c_ab_Km = "ab_Km"
                    c_veic_Km = "ve_KmIni"
                Else
                    app_Kms = "ve_Miles"
                    c_ab_Km = "ab_Miles"
                    c_veic_Km = "ve_MiIni"
                End If
                If App_Ltr Then
                    c_ab_Litros = "ab_Litros"
                    c_AuxComb_Custo = "AuxComb_CustoL"
                Else
                    c_ab_Litros = "ab_Galoes"
                    c_AuxComb_Custo = "AuxComb_CustoG"
                End If
                cmd.CommandText = "SELECT " & c_AuxComb_Custo & " FROM Veiculos INNER JOIN Aux_Combustivel ON Veiculos.ve_Combust = Aux_Combustivel.AuxComb_Cod" & _
                    " WHERE Veiculos.Del = 0 AND ve_Cod = @ve_Cod"
                CustoComb = cmd.ExecuteScalar
                ' Takes the latest date and the highest odometer reading; the next query fetches
                ' the quantity of the fill-up matching both.
                cmd.CommandText = "SELECT MAX(ab_Data) AS MaxDUA, MAX(" & c_ab_Km & ") AS MaxOUA FROM Abastecimentos WHERE Del = 0 AND ab_Veiculo = @ve_Cod"
                dr = cmd.ExecuteReader
                dr.Read()
                DataActual = dr("MaxDUA")
                OdometroUltAbast = dr("MaxOUA")
                dr.Close()
                ' The date is embedded as an MM-dd-yyyy literal while the vehicle code stays a
                ' parameter.
                cmd.CommandText = "SELECT " & c_ab_Litros & " FROM Abastecimentos WHERE Del = 0 AND ab_Veiculo = @ve_Cod AND ab_Data = '" & Format(DataActual, "MM-dd-yyyy") & "' AND " & c_ab_Km & " = " & CStr(OdometroUltAbast)

                QuantUlt = cmd.ExecuteScalar 'Quantidade da ultima altura
                txb_QuantUlt.Text = Math.Round(QuantUlt, 2)

                cmd.CommandText = "SELECT MAX(" & c_ab_Km & ") AS MaxOPA FROM Abastecimentos WHERE abastecimentos.Del = 0 AND ab_Data <= '" & Format(DataActual, "MM-dd-yyyy") & "' AND " & c_ab_Km & " < " & CStr(OdometroUltAbast) & " AND ab_Veiculo = @ve_Cod"

                ' MAX returns NULL when no earlier fill-up exists, and -135 marks that case, so
                ' distance is then measured from the vehicle's initial reading. Example: initial
                ' 10000, last fill-up 10450 with 30 litres gives distance 450 and consumption
                ' 100*30/450 = 6.67.
                OdometroPenAbast = CNull(cmd.ExecuteScalar, CStr(-135))
                If OdometroPenAbast = -135 Then
                    cmd.CommandText = "SELECT " & c_veic_Km & " FROM Veiculos WHERE del=0 AND ve_Cod = @ve_Cod"
                    OdometroUlt = OdometroUltAbast - cmd.ExecuteScalar
                Else
                    OdometroUlt = OdometroUltAbast - OdometroPenAbast
                End If

                txb_OdomUlt.Text = CStr(OdometroUlt)
                ' A zero distance becomes 1 only after being displayed, so the box still shows 0
                ' and the divisions below cannot divide by zero.
                If OdometroUlt = 0 Then OdometroUlt = 1
                txb_ConsUlt.Text = Math.Round(100 * QuantUlt / OdometroUlt, 2) 'consumo ultima altura
                txb_ValorUlt.Text = Math.Round(CustoComb * QuantUlt, 2)
                ' Cost per unit times consumption per 100 gives cost per 100 distance units, e.g.
                ' 1.5 * 6.67 = 10.00.
                txb_TotalUlt.Text = Math.Round(CustoComb * (100 * QuantUlt / OdometroUlt), 2)
                '-------------------------------------------------------------------------------------------------------
                cmd.CommandText = "SELECT " & app_Kms & " - " & c_veic_Km & " FROM Veiculos WHERE del=0 AND ve_Cod = @ve_Cod"
                OdometroTot = cmd.ExecuteScalar 'Kms totais
                txb_OdomTot.Text = CStr(OdometroTot)
                If OdometroTot = 0 Then OdometroTot = 1
                ' Sums every non-deleted fill-up, including the first, and divides by the total
                ' distance for the overall consumption.
                cmd.CommandText = "SELECT SUM(" & c_ab_Litros & ") FROM Abastecimentos WHERE Del = 0 AND ab_Veiculo = @ve_Cod"

                QuantTot = cmd.ExecuteScalar 'totais
                txb_QuantTot.Text = Math.Round(QuantTot, 2)
                txb_ConsTot.Text = Math.Round(100 * QuantTot / OdometroTot, 2)
                txb_ValorTot.Text = Math.Round(CustoComb * QuantTot, 2)
                txb_TotalTot.Text = Math.Round(CustoComb * (100 * QuantTot / OdometroTot), 2)
                ShowWaitCursor(False)

            Catch ex As SqlServerCe.SqlCeException
                ShowWaitCursor(False)
                MsgBox(CStr(ex.NativeError) & " - " & ex.Message, MsgBoxStyle.Critical)
            Catch ex As Exception
                ShowWaitCursor(False)
                MsgBox(CStr(Err.Number) & " - " & ex.Message, MsgBoxStyle.Critical)
            Finally
                ' Runs after success, either exception, and the early Exit Sub, so each selection
                ' opens and closes its own connection.
                RenvotiaDBCE.Close()
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Captions use keys prefixed with AppIdioma, while the unit labels use unprefixed keys;
    ''' lbl_Valor and lbl_Valor100 deliberately share the same text.
    ''' </summary>
    Public Sub FormIdiomas()
        Me.Text = LoadResGeral.GetString(AppIdioma + "_Estatisticas")
        lbl_SemAbastec.Text = LoadResLocal.GetString(AppIdioma + "_SemAbast")
        lbl_Veic.Text = LoadResGeral.GetString(AppIdioma + "_Veiculo")
        lbl_UltimoAbastec.Text = LoadResLocal.GetString(AppIdioma + "_UltAbastec")
        lbl_DataActual.Text = LoadResLocal.GetString(AppIdioma + "_DataActual")
        lbl_Consumo.Text = LoadResLocal.GetString(AppIdioma + "_Consumo")
        lbl_Quant.Text = LoadResLocal.GetString(AppIdioma + "_Quant")
        lbl_Valor.Text = LoadResLocal.GetString(AppIdioma + "_Custo")
        lbl_Valor100.Text = LoadResLocal.GetString(AppIdioma + "_Custo")
        lbl_Odometro.Text = LoadResGeral.GetString(AppIdioma + "_Odometro")
        If App_Km Then
            lbl_Odom.Text = LoadResGeral.GetString("Km")
        Else
            lbl_Odom.Text = LoadResGeral.GetString("Mi")
        End If
        If App_Ltr Then
            lbl_lit.Text = LoadResGeral.GetString("Ltr")
            lbl_Gal.Text = LoadResGeral.GetString("Ltr")
        Else
            lbl_lit.Text = LoadResGeral.GetString("Gal")
            lbl_Gal.Text = LoadResGeral.GetString("Gal")
        End If
    End Sub

End Class
