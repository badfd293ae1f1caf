Namespace Enumerador

    Public Enum Tipo_Documento_Nfce
        CPF
        Documento
    End Enum

End Namespace
