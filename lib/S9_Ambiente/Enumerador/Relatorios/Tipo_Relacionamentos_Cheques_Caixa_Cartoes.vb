Namespace Enumerador.Relatorios

    Public Enum Tipo_Relacionamentos_Cheques_Caixa_Cartoes
        Cheques
        Caixa
        Cartoes
    End Enum

End Namespace
