''' <summary>
''' The items a discount or surcharge of the whole movement falls on.
''' </summary>
Public Enum Tipo_Item_Desconto_Acrescimo
    Produto
    Servico
    Geral
End Enum
