Namespace Enumerador

    Public Enum Tipo_Assistente_Nova_Filial
        Padrao
    End Enum

End Namespace
