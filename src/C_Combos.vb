' Itens das combos e listas: mostram a Descricao e guardam o código
Public Class C_CombosGUID
    Public Codigo As Guid
    Public Descricao As String

    Public Overrides Function ToString() As String
        Return Descricao
    End Function
End Class

Public Class C_CombosGUIDOpcional
    Inherits C_CombosGUID
    Public Opcional As String
End Class

Public Class C_CombosNumerico
    Public Codigo As Integer
    Public Descricao As String

    Public Overrides Function ToString() As String
        Return Descricao
    End Function
End Class

Public Class C_CombosString
    Public Codigo As String
    Public Descricao As String

    Public Overrides Function ToString() As String
        Return Descricao
    End Function
End Class

' Valores de AuxComb_Res na tabela Aux_Combustivel
Public Enum Aux_Combustiveis As Short
    Super = 0
    c95 = 1
    c98 = 2
    Gasoleo = 3
    GPL = 4
End Enum
