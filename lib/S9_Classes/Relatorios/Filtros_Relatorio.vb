Imports S9_Utilitarios_Dados

''' <summary>What the reports' filters hold.</summary>
Friend Module Filtros_Relatorio

    ''' <summary>The key (Ordem) of the row a report's filter holds; 0 when none is chosen.</summary>
    Friend Function Chave_Filtro(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return CInt(If(Detalhe.Valor_Salvar, 0))
    End Function

End Module
