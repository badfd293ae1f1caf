Namespace Enumerador

    Public Enum Tipo_Envio_Email_Carta
        Carta
        Email
    End Enum

End Namespace
