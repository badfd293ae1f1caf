Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Prod_Serv_Tipo_Relatorio
        Relacao_Produtos
        Interno_Relatorio
    End Enum

End Namespace
