Namespace Enumerador.Movimento

    Public Enum Tipo_Movimento
        Entrada
        Saida
        Envio_De_Email_NFSe
        Entrada_
    End Enum

End Namespace
