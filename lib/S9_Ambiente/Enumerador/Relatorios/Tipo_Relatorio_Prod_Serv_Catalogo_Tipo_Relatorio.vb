Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio
        Vender
        Não_Vender
        Todos
    End Enum

End Namespace
