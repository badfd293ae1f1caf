Namespace Enumerador

    Public Enum Formas_Classificar_Valores_Financeiro_Contas
        Valor_Livre_Contabil
    End Enum

End Namespace
