Namespace Enumerador.Relatorios

    ''' <summary>Whose sales a report of sellers reads: the movement's first seller, its second or its commissioned person.</summary>
    Public Enum Vendedor_Relatorio_Comissoes
        Vendedor1
        Vendedor2
        Comissionado
    End Enum

End Namespace
