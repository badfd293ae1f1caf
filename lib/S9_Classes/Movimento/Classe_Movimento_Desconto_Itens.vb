''' <summary>
''' The commission kept when a discount or surcharge is spread over a movement's items: the
''' percentages of commission in force for the movement (Linha.Linha_Banco_Dados) beside the
''' standard ones (Linha); when a new discount would change the commission the screen puts the
''' standard percentages back and marks them as not checked (Verificada), for the user to check.
''' </summary>
Public Class Classe_Movimento_Desconto_Itens

    ''' <summary>The percentages of commission in force for the movement.</summary>
    Public Class Comissao
        Public Property Percentual_Desconto_Comissao As Decimal
        Public Property Percentual_Acrescimo_Comissao As Decimal
    End Class

    ''' <summary>The standard percentages, the ones in force (Linha_Banco_Dados) and whether the user checked them.</summary>
    Public Class Desconto_Itens
        Public Property Linha_Banco_Dados As New Comissao
        Public Property Percentual_Desconto_Comissao As Decimal
        Public Property Percentual_Acrescimo_Comissao As Decimal
        Public Property Verificada As Boolean = True
    End Class

    Public Property Linha As New Desconto_Itens

End Class
