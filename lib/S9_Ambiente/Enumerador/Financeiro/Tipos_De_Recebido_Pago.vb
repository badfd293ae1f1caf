Namespace Enumerador.Financeiro

    Public Enum Tipos_De_Recebido_Pago
        Lancamento_Conta_Bancaria
        Caixa
        Caixa_por_Lote
        Lancamento_de_Produto_ou_Servico
        Lancamento_de_Parcela
        Credito_de_Cliente
        Outros
        Cartao_Credito
        Cheque
        Conta_Caderno
    End Enum

End Namespace
