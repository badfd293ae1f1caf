Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Hub_Entrada_Encomendas_Testes

    <Fact>
    Public Sub Encomenda_Exige_Filial_Cliente_Produto_Quantidade_E_Data()
        Dim Encomenda As New Encomendas With {.Ordem_Filial = 1, .Ordem_Cli_For = 2, .Ordem_Prod_Serv = 3, .Quantidade = 1, .Data = Date.Today}
        Classe_Movimento_Encomendas.Validar(Encomenda)
        Encomenda.Quantidade = 0
        Assert.Equal("Qtde.", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Encomendas.Validar(Encomenda)).Nome_Campo)
        Encomenda.Ordem_Cli_For = 0
        Assert.Equal("Cliente", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Encomendas.Validar(Encomenda)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Pedidos_De_Compra_Um_Por_Fornecedor_E_Sem_Fornecedor_Fica_De_Fora()
        Dim Encomendas = {New Encomendas With {.Ordem = 1, .Ordem_Fornecedor = 7}, New Encomendas With {.Ordem = 2, .Ordem_Fornecedor = 0},
                          New Encomendas With {.Ordem = 3, .Ordem_Fornecedor = 7}, New Encomendas With {.Ordem = 4, .Ordem_Fornecedor = 9}}
        Dim Grupos = Classe_Movimento_Encomendas_Pedido_Compra.Agrupar_Por_Fornecedor(Encomendas)
        Assert.Equal(2, Grupos.Count)
        Assert.Equal({1, 3}, Grupos.First(Function(G) G.Key = 7).Select(Function(E) E.Ordem).ToArray())
    End Sub

    <Fact>
    Public Sub Relatorio_Dos_Pedidos_Gerados_Recusa_Sem_Pedido()
        Dim Controlador As New Classe_Movimento_Encomendas_Pedido_Compra
        Assert.Equal("Pedido", Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Abrir_Relatorio_Pedidos_Gerados()).Nome_Campo)
    End Sub

End Class
