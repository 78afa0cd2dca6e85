' Saves the trip shown on the form to the Deslocacoes table of a SQL Server CE database. SavInfo
' first runs Validar for required fields, then checks that the odometer readings are in order,
' that no date is after today and that the start is before the end. Any failed check, refusal or
' error shows a message and returns True, while a completed save returns False. An end reading
' above the vehicle's stored odometer also updates the Veiculos row in both km and miles. The trip
' is then inserted under a new GUID or updated by the key of row RegNum, both tables are refilled,
' RegNum is pointed back at the saved row and the form leaves edit mode.
Partial Public Class F_Desloc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grava Informação
    ''' </summary>
    ''' <returns>True ou falso e grava os dados na tabela passada</returns>
    ''' <remarks>Save Info and return true or false</remarks>
    Private Function SavInfo() As Boolean
        ' Validar returns True when a field is blank, and that result passes straight through as a
        ' failed save. This return is outside the Try, so the Finally close does not run for it.
        If Validar() Then Return True
        Try
            'Ver reglas de actualização
            Call M_FuncoesGerais.ShowWaitCursor(True)
            Dim KmIni As Integer
            Dim KmFim As Integer
            Dim MilesIni As Integer
            Dim MilesFim As Integer

            ' GetPureValue compares the two readings as numbers, so an end of 1200 against a start
            ' of 1350 stops the save with True before the database is touched.
            If M_FuncoesGerais.GetPureValue(txb_FimKm.Text) < M_FuncoesGerais.GetPureValue(txb_IniKm.Text) Then
                Call M_FuncoesGerais.ShowWaitCursor(False)
                Call MsgBox(LoadResLocal.GetString(AppIdioma + "_OdomDif"), MsgBoxStyle.Exclamation)
                Return True
            End If
            ''Datas superiores as da machine
            If dtp_DataIni.Value.Date > Today Or dtp_DataFim.Value.Date > Today Then
                Call M_FuncoesGerais.ShowWaitCursor(False)
                Call MsgBox(LoadResGlobal.GetString(AppIdioma + "_DataSup"), MsgBoxStyle.Exclamation)
                Return True
            End If
            ' The date and the spin-box time are joined as text and read back as a Date. A blank
            ' start time counts as 00:00 and a blank end time as 23:59, so a one-day trip with
            ' both times blank still starts before it ends.
            Dim DataIni As Date = dtp_DataIni.Value.Date & " " & CDate(M_FuncoesGerais.CEmpty(UpDown_HoraIni.Text, "0") & _
            ":" & M_FuncoesGerais.CEmpty(UpDown_MinIni.Text, "0") & ":00")
            Dim DataFim As Date = dtp_DataFim.Value.Date & " " & CDate(M_FuncoesGerais.CEmpty(UpDown_HoraFim.Text, "23") & _
            ":" & M_FuncoesGerais.CEmpty(UpDown_MinFim.Text, "59") & ":00")
            ' The full date and time are compared, so on the same day 14:00 to 09:30 is refused.
            If DataIni > DataFim Then
                Call M_FuncoesGerais.ShowWaitCursor(False)
                Call MsgBox(LoadResGlobal.GetString(AppIdioma + "_DtDesloc"), MsgBoxStyle.Exclamation)
                Return True
            End If

            ' One command object is reused for the vehicle update, the GUID query and the trip
            ' write, and the connection is opened only when it is closed.
            Dim UpdCmd As New SqlServerCe.SqlCeCommand
            UpdCmd.Connection = RenvotiaDBCE
            If RenvotiaDBCE.State = ConnectionState.Closed Then
                RenvotiaDBCE.Open()
            End If

            ' An end reading below the vehicle's odometer needs a Yes to go on and leaves the
            ' odometer as it is; No ends the save, returning True (nothing saved).
            If M_FuncoesGerais.GetPureValue(txb_FimKm.Text.Trim) < M_FuncoesGerais.GetPureValue(Odometro) Then
                Call M_FuncoesGerais.ShowWaitCursor(False)
                If MsgBox(M_FuncoesGerais.SubstituirTexto(LoadResGlobal.GetString(AppIdioma + "_OdomInferior"), vbCrLf), MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation) = MsgBoxResult.Yes Then
                Else
                    Return True

                End If
            ElseIf M_FuncoesGerais.GetPureValue(txb_FimKm.Text.Trim) > M_FuncoesGerais.GetPureValue(Odometro) Then                           'Case Saved is higher than Veiculos Odo, Update Odo to the new Higher 
                ' App_Km tells which unit the odometer boxes hold. The typed value goes to that
                ' column, and the other column gets Conversoes of it, with mode 1 when km are
                ' typed and mode 2 when miles are typed.
                If App_Km Then
                    UpdCmd.CommandText = "UPDATE Veiculos SET upd =1, ve_km =" & CInt((txb_FimKm.Text.Trim)) & ", ve_Miles =" & CInt(Conversoes(1, txb_FimKm.Text.Trim)) & _
                        " WHERE ve_Cod ='" & DirectCast(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "'"
                Else
                    UpdCmd.CommandText = "UPDATE Veiculos SET upd =1, ve_Miles =" & CInt((txb_FimKm.Text.Trim)) & ", ve_Km =" & CInt(Conversoes(2, txb_FimKm.Text.Trim)) & _
                        " WHERE ve_Cod ='" & DirectCast(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "'"
                End If

                UpdCmd.ExecuteNonQuery()

                ' Odometro takes the new reading, so a later save on this form compares against
                ' it.
                Odometro = txb_FimKm.Text
            End If

            ' The wait cursor is set again because the Yes/No branch above may have turned it off.
            Call M_FuncoesGerais.ShowWaitCursor(True)
            '-----------Obtenção do novo Codigo----------------{}------------
            Dim NovoCodigo As Guid
            If RegNovo Then
                ' The query yields one new GUID per App_Config row, and ExecuteScalar keeps the
                ' value from the first row.
                UpdCmd.CommandText = "SELECT NewId() as GUID FROM App_Config"
                If RenvotiaDBCE.State = ConnectionState.Closed Then
                    RenvotiaDBCE.Open()
                End If
                NovoCodigo = UpdCmd.ExecuteScalar
            Else
                ' An edited trip keeps the key of the row at RegNum in Dt_Main.
                NovoCodigo = Dt_Main.Rows(RegNum).Item(MainTableKeys)
            End If

            ' Both units are stored for the start and the end, and a blank box counts as 0.
            If App_Km Then
                KmIni = M_FuncoesGerais.CEmpty(txb_IniKm.Text, "0")
                MilesIni = Conversoes(1, M_FuncoesGerais.CEmpty(txb_IniKm.Text, "0"))
                KmFim = M_FuncoesGerais.CEmpty(txb_FimKm.Text, "0")
                MilesFim = Conversoes(1, M_FuncoesGerais.CEmpty(txb_FimKm.Text, "0"))
            Else
                KmIni = Conversoes(2, M_FuncoesGerais.CEmpty(txb_IniKm.Text, "0"))
                MilesIni = M_FuncoesGerais.CEmpty(txb_IniKm.Text, "0")
                KmFim = Conversoes(2, M_FuncoesGerais.CEmpty(txb_FimKm.Text, "0"))
                MilesFim = M_FuncoesGerais.CEmpty(txb_FimKm.Text, "0")
            End If

            If RegNovo Then

                ' Quotes in free text become ´ so they do not close the SQL string literal.
                ' Numbers use "." as the decimal separator and dates are written as MM-dd-yyyy.
                ' Times are stored both as separate hour and minute columns and as "H:M" text.
                ' CInt of the check box gives -1 when checked and 0 when not. New rows are flagged
                ' ins=1, del=0.
                UpdCmd.CommandText = "INSERT INTO Deslocacoes (de_Cod, de_Veiculo, de_Viagem, de_HoraIni, de_MinIni, de_Servico, de_KmIni, de_MilesIni, de_KmFim, de_MilesFim, de_Obs, de_HoraFim, de_MinFim, de_DataIni, de_DataFim, de_HorasIni, de_HorasFim, ins, del) VALUES ('" & _
               NovoCodigo.ToString & "', '" & _
               DirectCast(cmb_Veiculo.Items(cmb_Veiculo.SelectedIndex), C_CombosGUID).Codigo.ToString & "', '" & _
               Replace(txb_Viagem.Text, "'", "´") & "', " & _
               M_FuncoesGerais.CEmpty(UpDown_HoraIni.Text, "0") & "," & _
               M_FuncoesGerais.CEmpty(UpDown_MinIni.Text, "0") & "," & _
               CInt(chk_Servico.Checked) & "," & _
               (Replace(KmIni.ToString, DecSep, ".")) & ", " & _
               (Replace(MilesIni.ToString, DecSep, ".")) & "," & _
               (Replace(KmFim.ToString, DecSep, ".")) & "," & _
               (Replace(MilesFim.ToString, DecSep, ".")) & "," & _
               "'" & (Replace(txb_Notas.Text.Trim, "'", "´")) & "'," & _
               M_FuncoesGerais.CEmpty(UpDown_HoraFim.Text, "0") & "," & _
               M_FuncoesGerais.CEmpty(UpDown_MinFim.Text, "0") & ",'" & _
               Format(dtp_DataIni.Value, "MM-dd-yyyy") & "', '" & _
               Format(dtp_DataFim.Value, "MM-dd-yyyy") & "', '" & _
               M_FuncoesGerais.CEmpty(UpDown_HoraIni.Text, "0") & ":" & _
               M_FuncoesGerais.CEmpty(UpDown_MinIni.Text, "0") & "', '" & _
               M_FuncoesGerais.CEmpty(UpDown_HoraFim.Text, "0") & ":" & _
               M_FuncoesGerais.CEmpty(UpDown_MinFim.Text, "0") & "', 1, 0)"
            Else
                ' An edit writes the same fields as the insert except the vehicle and the key, and
                ' it flags the row with upd=1.
                UpdCmd.CommandText = "UPDATE Deslocacoes SET de_Viagem ='" & _
                Replace(txb_Viagem.Text, "'", "´") & "', de_HoraIni=" & _
                M_FuncoesGerais.CEmpty(UpDown_HoraIni.Text, "0") & ", de_MinIni=" & _
                M_FuncoesGerais.CEmpty(UpDown_MinIni.Text, "0") & ",de_Servico=" & _
                CInt(chk_Servico.Checked) & ", de_KmIni=" & _
                (Replace(KmIni.ToString, DecSep, ".")) & ", de_MilesIni=" & _
                (Replace(MilesIni.ToString, DecSep, ".")) & ",de_KmFim=" & _
                (Replace(KmFim.ToString, DecSep, ".")) & ", de_MilesFim=" & _
                (Replace(MilesFim.ToString, DecSep, ".")) & ", de_Obs='" & _
                (Replace(txb_Notas.Text, "'", "´")) & "', de_HoraFim=" & _
                M_FuncoesGerais.CEmpty(UpDown_HoraFim.Text, "0") & ", de_MinFim=" & _
                M_FuncoesGerais.CEmpty(UpDown_MinFim.Text, "0") & ", de_DataIni='" & _
                Format(dtp_DataIni.Value, "MM-dd-yyyy") & "', de_DataFim='" & _
                Format(dtp_DataFim.Value, "MM-dd-yyyy") & "', de_HorasIni='" & _
                M_FuncoesGerais.CEmpty(UpDown_HoraIni.Text, "0") & ":" & _
                M_FuncoesGerais.CEmpty(UpDown_MinIni.Text, "0") & "', de_HorasFim='" & _
                M_FuncoesGerais.CEmpty(UpDown_HoraFim.Text, "0") & ":" & _
                M_FuncoesGerais.CEmpty(UpDown_MinFim.Text, "0") & "', upd=1 WHERE de_Cod ='" & _
                Dt_Main.Rows(RegNum).Item(MainTableKeys).ToString & "'"
            End If
            If RenvotiaDBCE.State = ConnectionState.Closed Then
                RenvotiaDBCE.Open()
            End If
            UpdCmd.ExecuteNonQuery()
            ' The connection is closed before Adp_Main and Adp_Grid refill both tables, so the
            ' grid and the record view hold the saved data.
            Call RenvotiaDBCE.Close()
            Dt_Main.Clear()
            Adp_Main.Fill(Dt_Main)
            Dt_Grid.Clear()
            Adp_Grid.Fill(Dt_Grid)
            Try
                ' The saved row, new or edited, is found again, as its date may have moved it.
                Dim IndiceVista As Integer
                ' For an edit, NovoCodigo already holds the existing key, so one lookup serves
                ' both cases. The date is the same MM-dd-yyyy text that was written to the table.
                Dim ChaveProcura As Object() = New Object(1) {Format(dtp_DataIni.Value, "MM-dd-yyyy"), NovoCodigo}
                ' Find needs the view sorted on the same columns as ChaveProcura, date first and
                ' key last, so "ORDER BY " and "DESC" are stripped from MainTableSort and the
                ' key is added.
                Dt_Main.DefaultView.Sort = Replace(Replace(MainTableSort, "ORDER BY ", ""), "DESC", "") & ", " & MainTableKeys
                IndiceVista = Dt_Main.DefaultView.Find(ChaveProcura)
                ' The view's index is mapped back to the row's place in Dt_Main, which is
                ' sorted the other way. When the row is not found, RegNum keeps its old
                ' position; any error in this lookup is ignored.
                If IndiceVista <> -1 Then
                    RegNum = Dt_Main.Rows.IndexOf(Dt_Main.DefaultView(IndiceVista).Row)
                End If
            Catch ex As Exception

            End Try
            ' Clearing InfoAlt and RegNovo leaves edit mode before the buttons come back and
            ' MostraRegistos shows the record at RegNum.
            InfoAlt = False
            RegNovo = False
            Call BotoesVisible(True)
            Call MostraRegistos()
            Call M_FuncoesGerais.ShowWaitCursor(False)
        Catch x As SqlServerCe.SqlCeException
            ' Database errors show the native error number and the message, and the True result
            ' marks the save as failed.
            Call M_FuncoesGerais.ShowWaitCursor(False)
            Call MsgBox(x.NativeError & " - " & x.Message)
            SavInfo = True
        Catch
            ' Any other error shows Err's number and description and also returns True.
            Call M_FuncoesGerais.ShowWaitCursor(False)
            Call MsgBox(Err.Number & " - " & Err.Description)
            SavInfo = True
        Finally
            ' This close runs on every path inside the Try, including the early returns after the
            ' message boxes.
            RenvotiaDBCE.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any required field is blank, after one message that names them all. Each
    ''' blank field's label is appended followed by ", ".
    ''' </summary>
    Private Function Validar() As Boolean
        Dim Res As String = ""
        Dim FaltaCampo As Boolean
        If txb_Viagem.Text.Trim = "" Then
            Res += M_Principal.LoadResGlobal.GetString(AppIdioma + "_Viagem") & ", "
            FaltaCampo = True
            ' The focus moves with each blank box in turn, so the last blank one in check order,
            ' the end odometer before the start before the trip, ends up focused.
            txb_Viagem.Focus()
        End If
        If dtp_DataIni.Value.ToString = "" Then
            Res += M_Principal.LoadResGlobal.GetString(AppIdioma + "_ValDataIni") & ", "
            FaltaCampo = True
        End If
        If dtp_DataFim.Value.ToString = "" Then
            Res += M_Principal.LoadResGlobal.GetString(AppIdioma + "_ValDataFim") & ", "
            FaltaCampo = True
        End If
        If txb_IniKm.Text.Trim = "" Then
            Res += LoadResLocal.GetString(AppIdioma + "_OdomIni") & ", "
            FaltaCampo = True
            txb_IniKm.Focus()
        End If
        If txb_FimKm.Text.Trim = "" Then
            Res += LoadResLocal.GetString(AppIdioma + "_OdomFim") & ", "
            FaltaCampo = True
            txb_FimKm.Focus()
        End If
        ' The trailing ", " is cut off. For example, "A, B, " has length 6, and Mid keeps its
        ' first 4 characters, giving "A, B".
        If Len(Res) > 0 Then Res = Mid(Res, 1, Len(Res) - 2)
        If FaltaCampo Then
            Call Beep()
            Call Beep()
            ' The message shows the required-fields text, then the list of missing labels on the
            ' next line.
            Call MsgBox(M_Principal.LoadResGlobal.GetString(AppIdioma + "_Obrig") & vbCrLf & Res, MsgBoxStyle.Information)
        End If
        Validar = FaltaCampo
    End Function

End Class
