Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio
        Vender
        Não_Vender
    End Enum

End Namespace
