Namespace Enumerador.Financeiro

    Public Enum Tipos_Conta
        Cheque
        Boleto
        Cheque_Prazo
        Carteira
        Receber
        Cart_o_de_Conv_nio
        Cart_o_de_Cr_dito
        Cart_o_de_D_bito
        Duplicata
        Carnê
        Carne
        Convenio
        Cartoes
        Caixa
        Cheque_Pre
        Cheque_A_Vista
    End Enum

End Namespace
