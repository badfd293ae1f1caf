Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Codigo
        Linear
    End Enum

End Namespace
