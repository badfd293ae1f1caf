Namespace Enumerador.Movimento

    ''' <summary>Who a movement's note is made out to (Movimento.Natureza_Movimento): a person, a company or a foreigner.</summary>
    Public Enum Tipo_Destino_Movimento
        <EnumeradorAttribute("F", "Física")> Fisica = 0
        <EnumeradorAttribute("J", "Jurídica")> Juridica = 1
        <EnumeradorAttribute("E", "Estrangeiro")> Estrangeiro = 2
    End Enum

End Namespace
