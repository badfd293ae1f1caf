Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>What the reports' filters hold.</summary>
Friend Module Filtros_Relatorio

    ''' <summary>The key (Ordem) of the row a report's filter holds; 0 when none is chosen.</summary>
    Friend Function Chave_Filtro(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return CInt(If(Detalhe.Valor_Salvar, 0))
    End Function

    ''' <summary>The movements less the quotes: a quote is an exit of the kind Operacao_Saida.Orcamento, no sale, as the quotes statistics tells.</summary>
    Friend Function Sem_Orcamentos(Movimentos As IQueryable(Of Movimento)) As IQueryable(Of Movimento)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Orcamento = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Orcamento))
        Return Movimentos.Where(Function(M) Not (M.Entrada_Saida = Saida AndAlso M.Tipo_Operacao = Orcamento))
    End Function

End Module
