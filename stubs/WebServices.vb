' Stand-ins for the program's two web services, which can't be reached from here.
' Written for this project.
' - wsActualizar.ActualizarFinal (on-line update and advertising): a plain stand-in that
'   answers with the Publicidade and Actualizacoes tables' columns and no rows.
' - ws_Activacao.GerarCodigos (licence activation server): always refuses.
Namespace KilometerPPC.wsActualizar

    Public Class ActualizarFinal
        Public Timeout As Integer

        Public Function FillDataSetFinal(ByVal LastPub As Integer(), ByVal Final As Boolean) As DataSet
            Dim ds As New DataSet
            With ds.Tables.Add("Publicidade").Columns
                .Add("pub_Cod", GetType(Guid))
                .Add("pub_Numero", GetType(Integer))
                .Add("pub_Local", GetType(Short))
                .Add("pub_Inicio", GetType(DateTime))
                .Add("pub_Fim", GetType(DateTime))
                .Add("pub_Imagem", GetType(Byte()))
                .Add("pub_Tempo", GetType(Integer))
                .Add("pub_FileName", GetType(String))
            End With
            With ds.Tables.Add("Actualizacoes").Columns
                .Add("act_Cod", GetType(Guid))
                .Add("act_Data", GetType(DateTime))
                .Add("act_LastPub", GetType(Integer))
            End With
            Return ds
        End Function

        Public Sub Abort()
        End Sub
    End Class

End Namespace

Namespace KilometerPPC.ws_Activacao

    Public Class GerarCodigos
        Public Timeout As Integer

        ' A reply that starts with "-" is a refusal; the rest is its message
        Public Function ActivacaoPPC(ByVal PocketID As String, ByVal ProdID As String, ByVal AppCodigo As String, ByVal Tipo As Short) As String
            Return "-The activation server refused this product key."
        End Function

        Public Sub Abort()
        End Sub
    End Class

End Namespace
