Imports System.Collections.ObjectModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Composicao_Produtos_Testes

    Private Shared Function Componente(Ordem As Integer, Quantidade As Decimal) As Componente_Composicao
        Return New Componente_Composicao With {.Ordem_Prod_Serv_Componente = Ordem, .Quantidade = Quantidade, .Preco_Unitario = 2D}
    End Function

    ''' <summary>
    ''' A component is added with its quantity (added to that of the same component listed), never the product itself nor
    ''' without quantity; writing adds the new components, updates those kept and deletes those taken out.
    ''' </summary>
    <Fact>
    Public Sub Componentes_Adicionados_Removidos_E_Gravados()
        Dim Componentes As New ObservableCollection(Of Componente_Composicao)
        Classe_Industria_Composicao_Produtos.Adicionar(Componentes, 10, Componente(1, 2D))
        Classe_Industria_Composicao_Produtos.Adicionar(Componentes, 10, Componente(2, 1D))
        Classe_Industria_Composicao_Produtos.Adicionar(Componentes, 10, Componente(1, 3D))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Industria_Composicao_Produtos.Adicionar(Componentes, 10, Componente(10, 1D)))
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Industria_Composicao_Produtos.Adicionar(Componentes, 10, Componente(3, 0D)))
        Assert.Equal({1, 2}, Componentes.Select(Function(C) C.Ordem_Prod_Serv_Componente))
        Assert.Equal(5D, Componentes(0).Quantidade)
        Assert.Equal(10D, Componentes(0).Preco_Total)

        Componentes.RemoveAt(1)
        Classe_Industria_Composicao_Produtos.Adicionar(Componentes, 10, Componente(4, 7D))
        Dim Gravadas = New List(Of Prod_Serv_Composicao) From {
            New Prod_Serv_Composicao With {.Ordem = 1, .Ordem_Prod_Serv = 10, .Ordem_Prod_Serv_Componente = 1, .Quantidade = 2D},
            New Prod_Serv_Composicao With {.Ordem = 2, .Ordem_Prod_Serv = 10, .Ordem_Prod_Serv_Componente = 2, .Quantidade = 1D}}
        Dim Mudancas = Classe_Industria_Composicao_Produtos.Sincronizar(Gravadas, 10, Componentes)

        Dim Nova = Assert.Single(Mudancas.Item1)
        Assert.Equal(10, Nova.Ordem_Prod_Serv)
        Assert.Equal(4, Nova.Ordem_Prod_Serv_Componente)
        Assert.Equal(7D, Nova.Quantidade)
        Assert.Equal(2, Assert.Single(Mudancas.Item2).Ordem_Prod_Serv_Componente)
        Assert.Equal(5D, Gravadas(0).Quantidade)
    End Sub

End Class
