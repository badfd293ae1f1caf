Imports S9_Classes
Imports Xunit

Public Class Produtos_Sem_Movimentacao_Relatorio_Testes

    Private Shared ReadOnly Produtos As Linha_Produto_Sem_Movimentacao() = {
        New Linha_Produto_Sem_Movimentacao With {.Ordem_Prod_Serv = 1, .Produto = "ARAME", .Estoque = 4},
        New Linha_Produto_Sem_Movimentacao With {.Ordem_Prod_Serv = 2, .Produto = "BROCA", .Estoque = 7},
        New Linha_Produto_Sem_Movimentacao With {.Ordem_Prod_Serv = 3, .Produto = "COLA", .Estoque = 0},
        New Linha_Produto_Sem_Movimentacao With {.Ordem_Prod_Serv = 4, .Produto = "DISCO", .Estoque = -2},
        New Linha_Produto_Sem_Movimentacao With {.Ordem_Prod_Serv = 5, .Produto = "ESTOPA", .Estoque = 3, .Data_Cadastro = #5/10/2026#}}

    <Fact>
    Public Sub Lista_Os_Nao_Movimentados_Com_Estoque()
        Dim Lista = Classe_Produtos_Sem_Movimentacao_Relatorio.Sem_Movimentacao(Produtos, {2}, False, False, Nothing, Ordem_Produtos_Sem_Movimentacao.Descricao)
        Assert.Equal({"ARAME", "ESTOPA"}, Lista.Select(Function(L) L.Produto))
    End Sub

    <Fact>
    Public Sub Estoque_Zero_Ou_Negativo_Quando_Pedido_E_Sem_Estoque_Deixado_De_Fora()
        Assert.Equal({"ARAME", "COLA", "DISCO", "ESTOPA"},
                     Classe_Produtos_Sem_Movimentacao_Relatorio.Sem_Movimentacao(Produtos, {2}, True, False, Nothing, Ordem_Produtos_Sem_Movimentacao.Descricao).Select(Function(L) L.Produto))
        Assert.Equal({"ARAME", "DISCO", "ESTOPA"},
                     Classe_Produtos_Sem_Movimentacao_Relatorio.Sem_Movimentacao(Produtos, {2}, True, True, Nothing, Ordem_Produtos_Sem_Movimentacao.Descricao).Select(Function(L) L.Produto))
    End Sub

    <Fact>
    Public Sub Cadastrados_A_Partir_Da_Data_Ficam_De_Fora()
        Dim Lista = Classe_Produtos_Sem_Movimentacao_Relatorio.Sem_Movimentacao(Produtos, New Integer() {}, False, False, #5/10/2026#, Ordem_Produtos_Sem_Movimentacao.Estoque)
        Assert.Equal({"BROCA", "ARAME"}, Lista.Select(Function(L) L.Produto))
    End Sub

End Class
