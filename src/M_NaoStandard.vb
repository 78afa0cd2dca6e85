Option Explicit On 

Module M_NaoStandard

    ''' <summary>Funcao que realize alguma conversão de valores</summary>
    ''' <param name="Tipo">A conversão solicitada para realizar uma unidade:1-Mi/Km,2-Km/Mi,3-Gal/L,4-L/Gal</param>
    ''' <param name="Valor">O valor que se almeja converter</param>
    ''' <returns>Retorna o valor convertido</returns>
    Public Function Conversoes(ByVal Tipo As Byte, ByVal Valor As Single) As Single
        'Retorna o valor da conversão solicitada de determinada grandeza

        Select Case Tipo
            ' Cases 1 and 2 divide and multiply by the same constant, so they stay exact inverses;
            ' cases 3 and 4 pair likewise.
            Case 1 'Tipo 1 transforma milhas para km.
                Return Valor / Milha_Km
            Case 2 'Tipo 2 transforma quilometros para milhas.
                Return Valor * Milha_Km
            Case 3 'Tipo 3 transforma galões para litros.
                Return Valor / Gal_L
            Case 4 'Tipo 4 transforma litros para galões.
                Return Valor * Gal_L
        End Select
        ' Any Tipo outside 1 to 4 lands here and yields 0, the same result as converting a Valor
        ' of 0.
        Return 0
    End Function

End Module
