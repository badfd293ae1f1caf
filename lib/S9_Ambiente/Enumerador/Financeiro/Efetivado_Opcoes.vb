Namespace Enumerador.Financeiro

    Public Enum Efetivado_Opcoes
        Efetivados
        Nao_efetivados
        Ambos
    End Enum

End Namespace
