Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The information of a product in one size, colour and edition (UC_Informacoes_Produto): its purchases, newest
''' first, with the supplier, quantity and unit price (Compras), and what of it is lent to customers and not yet back
''' (Emprestados: the exits of the loan kind, Operacao_Saida.Emprestimo, with a balance).
''' </summary>
Public Class Classe_Info_Prod
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Property Compras As List(Of Linha_Info_Prod)
    Public Property Emprestados As List(Of Linha_Info_Prod)

    Public Sub New(Ordem_Prod_Serv As Integer, Ordem_Tamanho As Integer, Ordem_Cor As Integer, Ordem_Edicao As Long)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Linhas = Ler_Linhas(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(),
                                    Contexto.Set(Of View_Movimento_Pesquisa)().AsNoTracking(), Contexto.Set(Of Operacoes)().AsNoTracking(),
                                    Contexto.Set(Of Cli_For)().AsNoTracking(), Ordem_Prod_Serv, Ordem_Tamanho, Ordem_Cor, CInt(Ordem_Edicao))
            Compras = Linhas.Item1
            Emprestados = Linhas.Item2
        End Using
    End Sub

    ''' <summary>
    ''' The purchases (entries) and the open loans (exits of the loan kind with a balance) of the product's items of that
    ''' size, colour and edition, not deleted, newest first.
    ''' </summary>
    Public Shared Function Ler_Linhas(Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento),
                                      Pesquisas As IQueryable(Of View_Movimento_Pesquisa), Operacoes As IQueryable(Of Operacoes),
                                      Pessoas As IQueryable(Of Cli_For), Ordem_Prod_Serv As Integer, Ordem_Tamanho As Integer,
                                      Ordem_Cor As Integer, Ordem_Edicao As Integer) As Tuple(Of List(Of Linha_Info_Prod), List(Of Linha_Info_Prod))
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Emprestimo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Emprestimo))
        Dim Lidos = (From I In Itens
                     Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                     Group Join P In Pesquisas On P.Ordem_Movimento Equals M.Ordem Into Ps = Group
                     From P In Ps.DefaultIfEmpty()
                     Group Join O In Operacoes On O.Ordem Equals P.Ordem_Operacao Into Os = Group
                     From O In Os.DefaultIfEmpty()
                     Group Join C In Pessoas On C.Ordem Equals M.Ordem_Cli_For Into Cs = Group
                     From C In Cs.DefaultIfEmpty()
                     Where I.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso I.Ordem_Tamanho = Ordem_Tamanho AndAlso I.Ordem_Cor = Ordem_Cor AndAlso
                           I.Ordem_Edicao = Ordem_Edicao AndAlso Not I.Linha_Excluida AndAlso Not M.Apagado
                     Select New With {M.Entrada_Saida, .Tipo = O.Tipo, .Linha = New Linha_Info_Prod With {
                         .Sequencia = M.Sequencia, .Data = M.Data, .Codigo_Pessoa = C.Codigo, .Nome_Pessoa = C.Nome,
                         .Quantidade = I.Quantidade, .Preco_Unitario = I.Preco_Unitario, .Saldo = I.Saldo}}).ToList()
        Dim Ordenar = Function(Linhas As IEnumerable(Of Linha_Info_Prod)) Linhas.OrderByDescending(Function(L) L.Data).ThenByDescending(Function(L) L.Sequencia).ToList()
        Return Tuple.Create(Ordenar(Lidos.Where(Function(L) L.Entrada_Saida = Entrada).Select(Function(L) L.Linha)),
                            Ordenar(Lidos.Where(Function(L) L.Entrada_Saida = Saida AndAlso L.Tipo = Emprestimo AndAlso L.Linha.Saldo > 0).Select(Function(L) L.Linha)))
    End Function

End Class
