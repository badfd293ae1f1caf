Namespace Enumerador

    Public Enum Prod_Serv_Assis_Custo_Tipo_Calculo
        CALCULAR_SOBRE_PRECO_VENDA
    End Enum

End Namespace
