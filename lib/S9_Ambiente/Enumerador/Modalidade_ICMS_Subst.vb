Namespace Enumerador

    ''' <summary>
    ''' Which ICMS-ST base a tax class forces: by the product's list (positive, negative, neutral), a
    ''' margin (MVA), a price list (Pauta), a fixed value, or none (exempt).
    ''' </summary>
    Public Enum Modalidade_ICMS_Subst
        Lista_Positiva
        Lista_Negativa
        Lista_Neutra
        MVA
        Pauta
        Valor_Fixo
        Isento
    End Enum

End Namespace
