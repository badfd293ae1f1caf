Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The stock of a product. No table holds stock quantities: a product's stock in a branch is what the movements of that
''' branch whose stock was effected (the items' Estoque_Efetivado, the quantity effected of each) brought in (entries, Entrada_Saida "E") less what they
''' took out (exits, "S").
''' </summary>
Public Class Classe_ProdServ_Estoque

    ''' <summary>
    ''' The stock of the product in the branch Ordem_Filial, or in every branch when Todas_Filiais is set.
    ''' </summary>
    Public Shared Function Quantidade_Em_Estoque(Ordem_Prod_Serv As Integer, Ordem_Filial As Integer, Optional Todas_Filiais As Boolean = False) As Decimal
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Saldo(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(), Ordem_Prod_Serv, If(Todas_Filiais, 0, Ordem_Filial))
        End Using
    End Function

    ''' <summary>
    ''' The entries less the exits of the product in the effected items of the movements (of the branch Ordem_Filial; 0:
    ''' every branch).
    ''' </summary>
    Public Shared Function Saldo(Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento), Ordem_Prod_Serv As Integer, Ordem_Filial As Integer) As Decimal
        Return S9_Utilitarios_Dados.Funcoes_Util_Dados.Saldo_Estoque(Itens, Movimentos, Nothing, Nothing, Ordem_Filial, Ordem_Prod_Serv, 0, 0, 0, 0, 0, 0)
    End Function

    ''' <summary>Whether the product's stock was started: some movement effected its stock.</summary>
    Public Shared Function Estoque_Inicializado(Ordem_Prod_Serv As Integer) As Boolean
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of View_Movimento_Prod_Serv)().Any(Function(I) I.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida)
        End Using
    End Function

    ''' <summary>
    ''' The products of Consulta with stock in the branch Ordem_Filial (0: in any branch), by the rule of Saldo.
    ''' </summary>
    Public Shared Function Com_Estoque(Consulta As IQueryable(Of Prod_Serv), Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento), Ordem_Filial As Integer) As IQueryable(Of Prod_Serv)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Return Consulta.Where(Function(P) (From I In Itens
                                           Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                                           Where I.Ordem_Prod_Serv = P.Ordem AndAlso I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso
                                                 (Ordem_Filial = 0 OrElse M.Ordem_Filial = Ordem_Filial)
                                           Select CType(If(M.Entrada_Saida = Entrada, I.Estoque_Efetivado, -I.Estoque_Efetivado), Decimal?)).Sum() > 0D)
    End Function

End Class
