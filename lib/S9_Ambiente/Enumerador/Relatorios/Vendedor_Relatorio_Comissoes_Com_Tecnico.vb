Namespace Enumerador.Relatorios

    Public Enum Vendedor_Relatorio_Comissoes_Com_Tecnico
        Tecnico
        Tecnico_Vendedor
    End Enum

End Namespace
