Namespace Enumerador.Financeiro

    Public Enum Credito_Debito
        Credito
        Debito
        Caixa_Sem_Movimento
        Nenhum
        Sem_Sinal
        Entrar_Caixa
        Sair_Caixa
    End Enum

End Namespace
