Namespace Enumerador.Financeiro

    Public Enum Tipos_Conta
        Cheque
        Boleto
        Cheque_Prazo
        Carteira
        Receber
        <Enumerador(5, "Cartão de Convênio")> Cart_o_de_Conv_nio
        <Enumerador(6, "Cartão de Crédito")> Cart_o_de_Cr_dito
        <Enumerador(7, "Cartão de Débito")> Cart_o_de_D_bito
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
