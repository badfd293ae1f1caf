Namespace Enumerador.Movimento

    ' The screens compare a movement's direction (Classe_Movimento.Entrada_Saida_Enum, a Tipos_Operacao) with these
    ' kinds, so each carries the number of the same direction there; Entrada_ is another name of Entrada. A direction
    ' carries its code there too ("E", "S"), the one the NF-e exports keep.
    Public Enum Tipo_Movimento
        <Enumerador("E", "Entrada")> Entrada = 1
        <Enumerador("S", "Saida")> Saida = 0
        Envio_De_Email_NFSe = 2
        <Enumerador("E", "Entrada")> Entrada_ = 1
    End Enum

End Namespace
