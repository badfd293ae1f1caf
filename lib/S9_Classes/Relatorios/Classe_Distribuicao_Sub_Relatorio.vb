Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The stocks of the distribution report: for each product (not service) of the supplier given (every product when
''' none), its stock in each branch (the entries less the exits that moved the stock), the branch given first, then
''' the others by name; with Mostrar the products without stock anywhere are listed too, else only the branches holding
''' stock. Pesquisar_Sub reads them (Lista) and raises Pesquisa_Concluida.
''' </summary>
Public Class Classe_Distribuicao_Sub_Relatorio

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public Property Lista As New List(Of Linha_Distribuicao)

    ''' <summary>
    ''' The lines of the report from each product's stock per branch (Estoques: product, branch, stock): under each
    ''' product the branch given first, then the others by name; the branches without stock are left out, and the
    ''' products without stock in any branch too unless Mostrar (they then show the branch given with 0).
    ''' </summary>
    Public Shared Function Distribuir(Produtos As IEnumerable(Of String), Estoques As IEnumerable(Of Linha_Distribuicao), Filial As String, Mostrar As Boolean) As List(Of Linha_Distribuicao)
        Dim Linhas As New List(Of Linha_Distribuicao)
        Dim Por_Produto = Estoques.Where(Function(E) E.Estoque <> 0).ToLookup(Function(E) E.Produto)
        For Each Produto In Produtos
            Dim Do_Produto = Por_Produto(Produto).
                                      OrderBy(Function(E) If(E.Filial = Filial, 0, 1)).ThenBy(Function(E) E.Filial).ToList()
            If Do_Produto.Count = 0 Then
                If Mostrar Then Linhas.Add(New Linha_Distribuicao With {.Produto = Produto, .Filial = Filial, .Estoque = 0})
            Else
                Linhas.AddRange(Do_Produto)
            End If
        Next
        Return Linhas
    End Function

    ''' <summary>Reads the stocks of the supplier's products (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Sub(Mostrar As Boolean, Filial As Integer, Fornecedor As Object)
        Dim Erro As Exception = Nothing
        Try
            Dim Ordem_Fornecedor = CInt(If(Fornecedor, 0))
            Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Do_Fornecedor = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(F) F.Ordem_Cli_For = Ordem_Fornecedor).Select(Function(F) F.Ordem_Prod_Serv)
                Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Function(P) P.Tipo <> Servico AndAlso (Ordem_Fornecedor = 0 OrElse Do_Fornecedor.Contains(P.Ordem))).
                                   OrderBy(Function(P) P.Nome).Select(Function(P) New With {P.Ordem, P.Codigo, P.Nome}).ToList()
                Dim Nomes = Produtos.ToDictionary(Function(P) P.Ordem, Function(P) P.Codigo & " - " & P.Nome)
                Dim Filiais = Contexto.Set(Of Filiais)().AsNoTracking().ToDictionary(Function(F) F.Ordem, Function(F) F.Codigo & " - " & F.Nome)
                Dim Ordens = Produtos.Select(Function(P) CType(P.Ordem, Integer?)).ToList()
                Dim Estoques = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                Where Not I.Linha_Excluida AndAlso I.Estoque_Efetivado <> 0 AndAlso (Ordem_Fornecedor = 0 OrElse Ordens.Contains(I.Ordem_Prod_Serv))
                                Group By I.Ordem_Prod_Serv, M.Ordem_Filial Into Estoque = Sum(If(M.Entrada_Saida = Entrada, I.Estoque_Efetivado, -I.Estoque_Efetivado))
                                Select Ordem_Prod_Serv, Ordem_Filial, Estoque).ToList()
                Dim Nome_Filial = If(Filiais.ContainsKey(Filial), Filiais(Filial), "")
                Lista = Distribuir(Produtos.Select(Function(P) Nomes(P.Ordem)),
                                   Estoques.Where(Function(E) E.Ordem_Prod_Serv.HasValue AndAlso Nomes.ContainsKey(E.Ordem_Prod_Serv.Value)).
                                            Select(Function(E) New Linha_Distribuicao With {.Produto = Nomes(E.Ordem_Prod_Serv.Value),
                                                                                             .Filial = If(Filiais.ContainsKey(E.Ordem_Filial), Filiais(E.Ordem_Filial), ""),
                                                                                             .Estoque = E.Estoque}).ToList(),
                                   Nome_Filial, Mostrar)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

End Class
