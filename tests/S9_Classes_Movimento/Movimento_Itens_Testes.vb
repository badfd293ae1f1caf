Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Movimento_Itens_Testes

    Private Shared Function Item(Quantidade As Decimal, Preco As Decimal, Optional Tipo As String = "P") As Movimento_Item_Saida
        Dim Novo As New Movimento_Item_Saida
        Novo.Linha_Banco_Dados.Tipo = Tipo
        Novo.Quantidade = Quantidade
        Novo.Preco_Unitario = Preco
        Return Novo
    End Function

    <Fact>
    Public Sub Item_Totaliza_Com_Desconto_Em_Percentual_Ou_Valor()
        Dim I = Item(3, 10.5D)
        Assert.Equal(31.5D, I.Preco_Total_Sem_Desconto)
        I.Desconto_Percentual = 10
        Assert.Equal(3.15D, I.Desconto_Valor)
        Assert.Equal(28.35D, I.Preco_Total_Com_Desconto)
        I.Desconto_Valor = 6.3D
        Assert.Equal(20D, I.Desconto_Percentual)
        Assert.Equal(25.2D, I.Preco_Total_Com_Desconto)
        ' A new quantity keeps the percentage and recomputes the value.
        I.Quantidade = 2
        Assert.Equal(4.2D, I.Desconto_Valor)
        Assert.Equal(16.8D, I.Linha_Banco_Dados.Preco_Total_Com_Desconto)
    End Sub

    <Fact>
    Public Sub Item_Acha_A_Quantidade_De_Um_Total_Com_As_Casas_Do_Produto()
        Dim I = Item(1, 0)
        I.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = 3
        Assert.Equal(0.667D, I.Calcula_Quantidade_Usando_Preco_Total_Sem_Desconto(15D, 10D))
        I.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais = 0
        Assert.Equal(1D, I.Calcula_Quantidade_Usando_Preco_Total_Sem_Desconto(15D, 10D))
        Assert.Equal(0D, I.Calcula_Quantidade_Usando_Preco_Total_Sem_Desconto(0D, 10D))
    End Sub

    <Fact>
    Public Sub Itens_Recusados_Pela_Quantidade_Preco_Ou_Desconto_Maximo()
        Dim Controlador As New Classe_Movimento_Item_Saida_Tela_Saida
        Dim Bom = Item(1, 5)
        Dim Sem_Quantidade = Item(0, 5)
        Dim Desconto_Alto = Item(1, 5)
        Desconto_Alto.Linha_Banco_Dados.Limita_Desconto = True
        Desconto_Alto.Linha_Banco_Dados.Desconto_Maximo = 5
        Desconto_Alto.Desconto_Percentual = 6
        For Each I In {Bom, Sem_Quantidade, Desconto_Alto}
            Controlador.Lista_Adiciona_Linha(I)
        Next

        Dim Erros = Controlador.Validar_Itens()
        Assert.Equal(2, Erros.Count)
        Assert.IsType(Of Campo_Incorreto)(Erros(Sem_Quantidade))
        Assert.True(Erros.ContainsKey(Desconto_Alto))
        Assert.Equal({1, 2, 3}, Controlador.Lista.Select(Function(I) I.Linha_Banco_Dados.Numero_Linha))
    End Sub

    <Fact>
    Public Sub Desconto_Geral_Respeita_O_Maximo_E_O_Tipo_Dos_Itens()
        Dim Controlador As New Classe_Movimento_Item_Saida_Tela_Saida
        Dim Servico = Item(1, 100, "V")
        Servico.Linha_Banco_Dados.Limita_Desconto = True
        Servico.Linha_Banco_Dados.Desconto_Maximo = 5
        Dim Itens = {Item(1, 100), Servico}

        ' The services' limit does not hold for a discount on products.
        Controlador.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Produto, 10, 10, Itens)
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Servico, 10, 10, Itens))
        Assert.Throws(Of Campo_Incorreto)(Sub() Controlador.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Geral, 20, 10, Itens))
    End Sub

    ''' <summary>
    ''' P2 registered limiting its discount to 5 % and P3 free, typed on a sale: P2's item carries the limit the discount panel's
    ''' cap reads (the lowest maximum of the sale's items), P3's none, and 10 % on P2 is refused; a purchase's item of P2 is free.
    ''' </summary>
    <Fact>
    Public Sub Limite_De_Desconto_Do_Produto_Chega_Ao_Item_Digitado()
        Dim Linhas As New Dictionary(Of String, IEnumerable)
        Dim Digitar = Function(Movimento As Classe_Movimento, Produto As Prod_Serv) As Movimento_Item
                          Linhas("Prod_Serv") = {Produto}
                          Movimento.Controlador_Itens.Nova_Linha()
                          Assert.True(Movimento.Controlador_Itens.Linha.Acha_Produto(Produto.Codigo))
                          Movimento.Controlador_Itens.Linha.Quantidade = 1
                          Movimento.Controlador_Itens.Linha.Preco_Unitario = 20D
                          Movimento.Adiciona_Prod_Serv(True)
                          Return Movimento.Controlador_Itens.Lista_Sem_Excluidos.Last()
                      End Function
        Dim Limitado As New Prod_Serv With {.Ordem = 5, .Codigo = "P2", .Nome = "P2", .Limita_Desconto = True, .Desconto_Maximo = 5D}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Dim P2 = Digitar(Venda, Limitado), P3 = Digitar(Venda, New Prod_Serv With {.Ordem = 6, .Codigo = "P3", .Nome = "P3"})
                Assert.Equal({True, False}, {P2.Linha_Banco_Dados.Limita_Desconto, P3.Linha_Banco_Dados.Limita_Desconto})
                Assert.Equal(5D, P2.Linha_Banco_Dados.Desconto_Maximo)
                P2.Desconto_Percentual = 10
                Assert.Equal({P2}, Venda.Controlador_Itens.Validar_Itens().Keys.ToArray())
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                Compra.Nova_Linha()
                Assert.False(Digitar(Compra, Limitado).Linha_Banco_Dados.Limita_Desconto)
            End Sub, Linhas)
    End Sub

    <Fact>
    Public Sub Excluir_Item_Novo_Tira_Da_Lista_E_Gravado_So_Marca()
        Dim Controlador As New Classe_Movimento_Item_Saida_Tela_Saida
        Dim Novo = Item(1, 1)
        Dim Gravado = Item(1, 1)
        Gravado.Linha_Banco_Dados.Ordem = 7
        Controlador.Lista_Adiciona_Linha(Novo)
        Controlador.Lista_Adiciona_Linha(Gravado)

        Controlador.Marca_Linha_Excluida(Novo)
        Controlador.Marca_Linha_Excluida(Gravado)
        Assert.Equal(1, Controlador.Lista.Count)
        Assert.True(Gravado.Linha_Banco_Dados.Linha_Excluida)
        Assert.Empty(Controlador.Lista_Sem_Excluidos)
    End Sub

    <Fact>
    Public Sub Movimento_Soma_Produtos_Servicos_Descontos_E_Frete()
        Dim Produto = Item(2, 50)
        Produto.Desconto_Percentual = 10
        Dim Servico = Item(1, 30, "V")
        Dim Mov As New Movimento With {.Desconto_Total_Geral = 5, .Frete_Valor_Somado = 12, .Despesa_Acessoria = 3}

        Classe_Movimento.Totalizar(Mov, {Produto, Servico})
        Assert.Equal(90D, Mov.Preco_Total_Prod)
        Assert.Equal(30D, Mov.Preco_Total_Serv)
        Assert.Equal(130D, Mov.Preco_Total_Sem_Desconto_Somado)
        Assert.Equal(10D, Mov.Desconto_Valor_Somado)
        Assert.Equal(130D, Mov.Preco_Final_Somado)

        Mov.Desconto_Total_Geral = 200
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento.Totalizar(Mov, {Produto, Servico}))
    End Sub

    <Fact>
    Public Sub Serie_Repetida_No_Item_E_Recusada_E_As_Series_Ficam_Na_Linha_Do_Item()
        Dim I = Item(2, 10)
        With I.Controlador_Movimento_Item_Serie
            .Nova_Linha()
            .Linha.Serie = "ABC1"
            .Gravar_Linha()
            .Nova_Linha()
            .Linha.Serie = "abc1"
            Assert.Throws(Of Campo_Incorreto)(Sub() .Gravar_Linha())
            .Linha.Serie = "ABC2"
            .Gravar_Linha()
        End With
        Assert.Equal({"ABC1", "ABC2"}, I.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Select(Function(S) S.Serie))
        I.Controlador_Movimento_Item_Serie.Apagar_Lista()
        Assert.Empty(I.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie)
    End Sub

    ''' <summary>A product typed on an item takes its price in the item's price table.</summary>
    <Fact>
    Public Sub Produto_Achado_Toma_O_Preco_Da_Tabela_Do_Item()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Novo = Item(2D, 0D)
                Novo.Linha_Banco_Dados.Ordem_Tabela_Preco = 2
                Assert.True(Novo.Acha_Produto("P1"))
                Assert.Equal({10D, 20D}, {Novo.Preco_Unitario, Novo.Preco_Total_Com_Desconto})
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P1"}}},
                                                                 {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 2, .Preco = 10D}}}})
    End Sub

End Class
