' Copies one row of Dt_Main into the form's controls and works out the distance total, and resets
' those controls to empty defaults. MostraRegistos reads the row at index RegNum, so that index
' must be valid for Dt_Main.Rows. MostraReg is True only while the controls are being filled. Both
' routines end with InfoAlt set to False.
Partial Public Class F_Desloc
    Inherits System.Windows.Forms.Form

#Region "Funções Auxiliares"

#Region "Manuseamento Information"


    ''' <summary>
    ''' RegNum is zero-based but shown one-based in the counter, so RegNum 0 of 5 rows shows "1/5".
    ''' </summary>
    Private Sub MostraRegistos()
        ShowWaitCursor(True)

        Me.MostraReg = True

        'Mostra o número do registo activo no NavigationBar
        lbl_TotalReg.Text = CStr(RegNum + 1) & "/" & CStr(Dt_Main.Rows.Count)
        txb_Viagem.Text = CStr(Dt_Main.Rows(RegNum).Item("de_Viagem"))
        chk_Servico.Checked = CBool(Dt_Main.Rows(RegNum).Item("de_Servico"))
        txb_Notas.Text = Dt_Main.Rows(RegNum).Item("de_Obs").ToString

        ' A null date leaves the picker holding whatever value it already had, which may be the
        ' previous record's.
        If Not IsDBNull(Dt_Main.Rows(RegNum).Item("de_DataIni")) Then
            Me.dtp_DataIni.Value = CDate(Dt_Main.Rows(RegNum).Item("de_DataIni").ToString)
        End If

        If Not IsDBNull(Dt_Main.Rows(RegNum).Item("de_DataFim")) Then
            Me.dtp_DataFim.Value = CDate(Dt_Main.Rows(RegNum).Item("de_DataFim").ToString)
        End If

        ' App_Km picks the kilometre or the mile columns, and both fill the same two text boxes,
        ' rounded to two decimals.
        If App_Km = True Then
            txb_IniKm.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("de_KmIni")), 2))
            txb_FimKm.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("de_KmFim")), 2))

        Else
            txb_IniKm.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("de_MilesIni")), 2))
            txb_FimKm.Text = CStr(Math.Round(CDbl(Dt_Main.Rows(RegNum).Item("de_MilesFim")), 2))

        End If

        UpDown_HoraIni.Text = CStr(Dt_Main.Rows(RegNum).Item("de_HoraIni"))
        UpDown_MinIni.Text = CStr(Dt_Main.Rows(RegNum).Item("de_MinIni"))
        UpDown_HoraFim.Text = CStr(Dt_Main.Rows(RegNum).Item("de_HoraFim"))
        UpDown_MinFim.Text = CStr(Dt_Main.Rows(RegNum).Item("de_MinFim"))


        ' The distance is the end reading less the start, and 0 when the end is not above the
        ' start. Example: 1250.5 − 1200 gives 50.5.
        If CSng(txb_FimKm.Text) > CSng(txb_IniKm.Text) Then
            txb_TotalKm.Text = CStr(Math.Round(GetPureValue(txb_FimKm.Text) - GetPureValue(txb_IniKm.Text), 2))

        Else
            txb_TotalKm.Text = "0"
        End If

        InfoAlt = False
        Me.MostraReg = False

        Me.BotoesVisible(True)

        ShowWaitCursor(False)
    End Sub

#End Region

    ''' <summary>
    ''' Only the times, texts and check box are reset; the date pickers and the record counter keep
    ''' their values.
    ''' </summary>
    Private Sub LimpaForm()
        ' A failing assignment is skipped, so the remaining controls are still cleared.
        On Error Resume Next
        UpDown_HoraFim.Value = 0
        UpDown_HoraIni.Value = 0
        UpDown_MinFim.Value = 0
        UpDown_MinIni.Value = 0
        txb_Viagem.Text = ""
        txb_IniKm.Text = ""
        txb_FimKm.Text = ""
        txb_TotalKm.Text = ""
        txb_Notas.Text = ""
        chk_Servico.Checked = False
        InfoAlt = False
    End Sub

#End Region



End Class
