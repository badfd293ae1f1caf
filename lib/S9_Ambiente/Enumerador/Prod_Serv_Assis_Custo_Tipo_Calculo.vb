Namespace Enumerador

    Public Enum Prod_Serv_Assis_Custo_Tipo_Calculo
        CALCULAR_SOBRE_PRECO_VENDA
        CALCULAR_SOBRE_PRECO_CUSTO
    End Enum

End Namespace
