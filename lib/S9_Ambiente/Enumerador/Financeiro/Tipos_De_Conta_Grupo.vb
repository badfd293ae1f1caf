Namespace Enumerador.Financeiro

    Public Enum Tipos_De_Conta_Grupo
        Cartao
        Duplicata
        Cheque
        Efetivo_Transferido
        Pagar_Fornecedor
        Receber_Cartao_Credito
        Receber_Cliente
        CONTA_LIQUIDADA
        Desconto_Em_Cheque
        Conta_Administradora
        Cheque_Proprio_Terceiro
        Padrao
        Parcelamentos
        Cheques
        Dois
        Oito
        Cheque_Proprio
        Cartao_Credito
        Prazo
        Avulso
        Convencionais_Vendas
        CHEQUE_RECEBIDO
        Parcelamento
    End Enum

End Namespace
