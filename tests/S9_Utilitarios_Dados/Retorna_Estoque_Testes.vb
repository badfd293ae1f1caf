Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Retorna_Estoque_Testes

    <Fact>
    Public Sub Estoque_da_grade_e_do_lote_conta_so_os_seus_itens_fora_o_movimento_desconsiderado()
        Dim Movimentos As New List(Of Movimento) From {
            New Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "E"},
            New Movimento With {.Ordem = 2, .Ordem_Filial = 1, .Entrada_Saida = "S"},
            New Movimento With {.Ordem = 3, .Ordem_Filial = 1, .Entrada_Saida = "S"}}
        Dim Itens As New List(Of View_Movimento_Prod_Serv) From {
            New View_Movimento_Prod_Serv With {.Ordem = 10, .Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 10, .Estoque_Efetivado = 10},
            New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 1, .Ordem_Prod_Serv = 9, .Ordem_Cor = 5, .Ordem_Tamanho = 2, .Quantidade = 4, .Estoque_Efetivado = 4},
            New View_Movimento_Prod_Serv With {.Ordem = 12, .Ordem_Movimento = 2, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 3, .Estoque_Efetivado = 3},
            New View_Movimento_Prod_Serv With {.Ordem = 13, .Ordem_Movimento = 3, .Ordem_Prod_Serv = 9, .Ordem_Cor = 1, .Ordem_Tamanho = 2, .Quantidade = 1, .Estoque_Efetivado = 1}}
        Dim Lotes As New List(Of View_Movimento_Prod_Serv_Lote) From {
            New View_Movimento_Prod_Serv_Lote With {.Ordem_Movimento_Prod_Serv = 10, .Ordem_Prod_Serv_Lote = 7, .Quantidade_Itens = 6},
            New View_Movimento_Prod_Serv_Lote With {.Ordem_Movimento_Prod_Serv = 10, .Ordem_Prod_Serv_Lote = 8, .Quantidade_Itens = 4},
            New View_Movimento_Prod_Serv_Lote With {.Ordem_Movimento_Prod_Serv = 12, .Ordem_Prod_Serv_Lote = 7, .Quantidade_Itens = 3}}
        Dim Saldo = Function(Cor As Integer, Lote As Integer, Desconsiderar As Integer) Funcoes_Util_Dados.Saldo_Estoque(
            Itens.AsQueryable(), Movimentos.AsQueryable(), Lotes.AsQueryable(), New List(Of View_Movimento_Prod_Serv_Serie)().AsQueryable(),
            1, 9, 2, Cor, 0, Lote, 0, Desconsiderar)

        Assert.Equal(10D, Saldo(0, 0, 0))
        Assert.Equal(6D, Saldo(1, 0, 0))
        Assert.Equal(7D, Saldo(1, 0, 3))
        Assert.Equal(3D, Saldo(1, 7, 0))
    End Sub

End Class
