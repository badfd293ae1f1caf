Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Encomendas_Layout
        Sintetico
    End Enum

End Namespace
