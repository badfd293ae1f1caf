Namespace Enumerador.Relatorios

    Public Enum Vendedor_Relatorio_Comissoes_Com_Vendedor_Tecnico
        Tecnico
        Vendedor_Tecnico
    End Enum

End Namespace
