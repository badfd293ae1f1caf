Namespace Enumerador.Movimento

    ' The screens compare a movement's direction (Classe_Movimento.Entrada_Saida_Enum, a Tipos_Operacao) with these
    ' kinds, so each carries the number of the same direction there; Entrada_ is another name of Entrada.
    Public Enum Tipo_Movimento
        Entrada = 1
        Saida = 0
        Envio_De_Email_NFSe = 2
        Entrada_ = 1
    End Enum

End Namespace
