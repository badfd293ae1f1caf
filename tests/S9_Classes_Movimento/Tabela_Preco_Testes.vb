Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Tabela_Preco_Testes

    Private Shared Function Item(Produto As Integer?, Preco As Decimal, Optional Promocional As Boolean = False) As Movimento_Item_Saida
        Dim Novo As New Movimento_Item_Saida
        Novo.Linha_Banco_Dados.Ordem_Prod_Serv = Produto
        Novo.Linha_Banco_Dados.Utilizou_Preco_Promocional = Promocional
        Novo.Quantidade = 2
        Novo.Preco_Unitario = Preco
        Return Novo
    End Function

    <Fact>
    Public Sub Nova_Tabela_Da_Os_Precos_Dela_Menos_Ao_Promocional_E_Ao_Produto_Sem_Preco()
        Dim Com_Preco = Item(1, 10D)
        Dim Promocional = Item(1, 8D, True)
        Dim Sem_Preco = Item(2, 5D)
        Classe_Movimento.Aplicar_Precos({Com_Preco, Promocional, Sem_Preco}, New Dictionary(Of Integer, Decimal) From {{1, 12.5D}}, 3)

        Assert.Equal(12.5D, Com_Preco.Preco_Unitario)
        Assert.Equal(25D, Com_Preco.Preco_Total_Sem_Desconto)
        Assert.Equal(3, Com_Preco.Linha_Banco_Dados.Ordem_Tabela_Preco)
        Assert.Equal(8D, Promocional.Preco_Unitario)
        Assert.Equal(5D, Sem_Preco.Preco_Unitario)
    End Sub

    ''' <summary>
    ''' P1 of 40,00 on table 1 and 28,00 in a promotion of the table running in the branch: an item typed on a sale takes 28,00,
    ''' marked promotional; a purchase's item, and the sale's next item once no promotion runs, take 40,00.
    ''' </summary>
    <Fact>
    Public Sub Item_De_Venda_Digitado_Na_Promocao_Toma_O_Preco_Promocional()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P1", .Nome = "P1"}}},
            {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 1, .Preco = 40D}}},
            {"Prod_Serv_Promocao", {New Prod_Serv_Promocao With {.Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 1, .Ordem_Filial = 3, .Preco = 28D}}}}
        Dim Digitar = Function(Movimento As Classe_Movimento) As Movimento_Item
                          Movimento.Controlador_Itens.Inicializa_Padroes_Linha(1)
                          Movimento.Controlador_Itens.Nova_Linha()
                          Assert.True(Movimento.Controlador_Itens.Linha.Acha_Produto("P1"))
                          Return Movimento.Controlador_Itens.Linha
                      End Function
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Dim Promocional = Digitar(Venda)
                Assert.Equal(28D, Promocional.Preco_Unitario)
                Assert.True(Promocional.Linha_Banco_Dados.Utilizou_Preco_Promocional)
                Dim Compra = Digitar(New Classe_Movimento_Entrada_Tela_Entrada)
                Linhas.Remove("Prod_Serv_Promocao")
                For Each Digitado In {Compra, Digitar(Venda)}
                    Assert.Equal(40D, Digitado.Preco_Unitario)
                    Assert.False(Digitado.Linha_Banco_Dados.Utilizou_Preco_Promocional)
                Next
            End Sub, Linhas)
    End Sub

    ''' <summary>
    ''' A sale on table 2 with P1 (5) typed at 35,00 and P2 (6) at its promotion's 8,00, its table changed to 1, where P1 costs 40,00
    ''' and runs a 28,00 promotion: P1 takes 28,00, marked promotional, as typed on table 1; P2 keeps its price.
    ''' </summary>
    <Fact>
    Public Sub Venda_Com_Tabela_Trocada_Toma_O_Preco_Promocional_Da_Nova_Tabela()
        Dim Digitado = Item(5, 35D)
        Dim Promocional = Item(6, 8D, True)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Linha = New Movimento With {.Ordem_Tabela_Preco = 2}
                Venda.Controlador_Itens.Lista_Adiciona_Linha(Digitado)
                Venda.Controlador_Itens.Lista_Adiciona_Linha(Promocional)
                Venda.Linha.Ordem_Tabela_Preco = 1
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 1, .Preco = 40D}}},
                {"Prod_Serv_Promocao", {New Prod_Serv_Promocao With {.Ordem_Prod_Serv = 5, .Ordem_Tabela_Preco = 1, .Ordem_Filial = 3, .Preco = 28D}}}})

        Assert.Equal(28D, Digitado.Preco_Unitario)
        Assert.True(Digitado.Linha_Banco_Dados.Utilizou_Preco_Promocional)
        Assert.Equal(8D, Promocional.Preco_Unitario)
    End Sub

    ''' <summary>
    ''' 5 % over a sale with P1 at its promotion, checked on the discount screen's copies of the items: under "Lançar desconto na
    ''' diferença" it is accepted (it falls on the other items); under "Não permitir desconto" it is refused, naming P1.
    ''' </summary>
    <Fact>
    Public Sub Desconto_Sobre_Venda_Com_Item_Promocional_Segue_A_Configuracao()
        Dim Promocional = Item(5, 28D, True)
        Promocional.Linha_Banco_Dados.Codigo = "P1"
        Dim Copias = {Promocional, Item(6, 10D)}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Configuracoes_Movimento.DESCONTO_PRECOS_PROMOCIONAIS = Enumerador.Movimento.Desconto_Precos_Promocionais.Lancar_Desconto_Na_Diferenca
                Venda.Controlador_Itens.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Geral, 1D, 5, Copias)
                Venda.Configuracoes_Movimento.DESCONTO_PRECOS_PROMOCIONAIS = Enumerador.Movimento.Desconto_Precos_Promocionais.Nao_Permitir_Desconto
                Dim Recusa = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Venda.Controlador_Itens.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Geral, 1D, 5, Copias))
                Assert.Equal("O item P1 está com preço promocional e não aceita desconto.", Recusa.Message)
                Assert.Equal("Desconto Incorreto Geral", Recusa.Nome_Campo)
            End Sub)
    End Sub

    ''' <summary>
    ''' The sale start's price table list gives the start's Ordem_Tabela_Preco, which the new sale takes, the entry picked
    ''' by its SelectedValuePath: the Ordem of the table among the entries TabelaCombo lists.
    ''' </summary>
    <Fact>
    Public Sub Inicio_Da_Venda_Toma_A_Ordem_Da_Tabela_Escolhida()
        Dim X As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Dim Combo = XElement.Parse(Campos_Ligados_Testes.Fonte("UC_Movimento_Layout_Mercado_Inicial.xaml")).Descendants().Single(Function(E) CStr(E.Attribute(X + "Name")) = "ComoBox_Tabela_Preco")
        Dim Atacado As New Item_Lista(7, "Atacado")
        Assert.Matches("^\{Binding DataContext\.Ordem_Tabela_Preco,", CStr(Combo.Attribute("SelectedValue")))
        Assert.Equal(7, GetType(Item_Lista).GetProperty(CStr(Combo.Attribute("SelectedValuePath"))).GetValue(Atacado))
    End Sub

End Class
