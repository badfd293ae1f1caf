Namespace Enumerador.Financeiro

    Public Enum Tipo_Baixa_Conta_Caderno
        Saida_Conta_Caderno
        Recebimento
        Desconto
        Acrescimo
        Sangria_Valor_Cliente_Nao_Recebeu
    End Enum

End Namespace
