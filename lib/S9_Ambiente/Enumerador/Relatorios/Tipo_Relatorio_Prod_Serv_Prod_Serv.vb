Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Prod_Serv_Prod_Serv
        Produto_E_Servico
        Produto
        Servico
    End Enum

End Namespace
