Namespace Enumerador.Financeiro

    Public Enum Opcoes_Informacoes_Dinheiro_Vale_Debito
        Conta_Recebida
        Conta_Paga
        Intercambia_Vale
        Repasse_Debito
    End Enum

End Namespace
