Namespace Enumerador

    ''' <summary>
    ''' Which ICMS base a tax class forces: the value of the products, a margin (MVA), a price list
    ''' (Pauta), a fixed value, or none (exempt).
    ''' </summary>
    Public Enum Modalidade_ICMS_Normal
        Valores_Produtos
        MVA
        Pauta
        Valor_Fixo
        Isento
    End Enum

End Namespace
