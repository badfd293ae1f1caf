Namespace Enumerador.Relatorios

    ''' <summary>The field of the mailing list the labels are printed in the order of (Nenhum: as the list was written).</summary>
    Public Enum Tipo_Relatorio_Impressao_Etiquetas_Ordem
        Nenhum
        Nome
        CEP
        Cidade
        UF
    End Enum

End Namespace
