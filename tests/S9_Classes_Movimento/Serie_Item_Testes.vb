Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Serie_Item_Testes

    <Fact>
    Public Sub Entrada_Traz_Serie_Nova_E_Saida_Leva_Serie_Disponivel()
        Dim Series As New Classe_Movimento_Item_Serie(New Movimento_Item_Saida)
        Series.Nova_Linha()
        Dim Disponivel As New Prod_Serv_Serie With {.Ordem = 4, .Serie = "X1", .Disponivel = True}
        Dim Vendida As New Prod_Serv_Serie With {.Ordem = 5, .Serie = "X2", .Disponivel = False}

        Assert.True(Series.Serie_Serve(Nothing, True))
        Assert.False(Series.Serie_Serve(Disponivel, True))
        Assert.False(Series.Serie_Serve(Nothing, False))
        Assert.False(Series.Serie_Serve(Vendida, False))
        Assert.True(Series.Serie_Serve(Disponivel, False))
        Assert.Equal(4, Series.Linha.Ordem_Prod_Serv_Serie)
    End Sub

    <Fact>
    Public Sub Cada_Serie_Gravada_Fica_No_Item_E_A_Proxima_Comeca_Em_Branco()
        Dim Series As New Classe_Movimento_Item_Serie(New Movimento_Item_Saida)

        Series.Linha.Serie = "A1"
        Series.Gravar_Linha()
        Series.Linha.Serie = "A2"
        Series.Gravar_Linha()

        Assert.Equal({"A1", "A2"}, Series.Lista.Select(Function(L) L.Serie))
        Assert.Null(Series.Linha.Serie)
    End Sub

    ''' <summary>
    ''' The item's serial panel (purchase, sale, XML import, expedition) marks its box and tells the user of a refusal of the
    ''' field "Série": a serial number typed again on an entry and on a sale, and on a sale one the product does not have
    ''' available (its panel checks it); nothing is added.
    ''' </summary>
    <Fact>
    Public Sub Serie_Repetida_Ou_Indisponivel_E_Recusada_No_Campo_Do_Painel()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 11, .Ordem_Prod_Serv = 9, .Serie = "S-1", .Disponivel = True}}},
                                                                   {"View_Prod_Serv_Series", {New View_Prod_Serv_Series With {.Ordem = 11, .Ordem_Prod_Serv = 9, .Ordem_Filial = 3, .Serie = "S-1"}}}}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                For Each Item As Movimento_Item In {New Movimento_Item_Entrada, New Movimento_Item_Saida}
                    Dim Entrada = TypeOf Item Is Movimento_Item_Entrada, Series = Item.Controlador_Movimento_Item_Serie
                    Series.Verificar_Configuracao = Not Entrada
                    Series.Localiza("S-1", Entrada)
                    Series.Gravar_Linha()
                    For Each Serie In If(Entrada, {"S-1"}, {"S-1", "NAO-EXISTE"})
                        If Serie = "NAO-EXISTE" Then Linhas("Prod_Serv_Serie") = {}
                        Series.Localiza(Serie, Entrada)
                        Assert.Equal("Série", Assert.Throws(Of Campo_Incorreto)(Sub() Series.Gravar_Linha()).Nome_Campo)
                    Next
                    Assert.Equal("S-1", Assert.Single(Series.Lista).Serie)
                Next
            End Sub, Linhas)
    End Sub

    ''' <summary>
    ''' An exit takes a serial number only from the stock of its branch (View_Prod_Serv_Series, which counts effected movements):
    ''' S-1, registered available by a purchase not yet effected or held by another branch, is refused on the sale's serial
    ''' panel, and on the transfer's and service order's (built without Verificar_Configuracao); in the stock of branch 3,
    ''' asked of the search, it is taken on the same panel.
    ''' </summary>
    <Fact>
    Public Sub Saida_Leva_Somente_Serie_Em_Estoque_Na_Filial()
        Dim Servidor As Sem_Servidor = Nothing
        For Each Verificar In {True, False}
            Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 11, .Ordem_Prod_Serv = 9, .Serie = "S-1", .Disponivel = True}}}}
            Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Series = New Movimento_Item_Saida().Controlador_Movimento_Item_Serie
                    Series.Verificar_Configuracao = Verificar
                    Series.Localiza("S-1", False)
                    Assert.Equal("Série", Assert.Throws(Of Campo_Incorreto)(Sub() Series.Gravar_Linha()).Nome_Campo)
                    Linhas.Add("View_Prod_Serv_Series", {New View_Prod_Serv_Series With {.Ordem = 11, .Ordem_Prod_Serv = 9, .Ordem_Filial = 3, .Serie = "S-1"}})
                    Assert.True(Series.Localiza("S-1", False))
                    Series.Gravar_Linha()
                    Assert.Equal(11, Assert.Single(Series.Lista).Ordem_Prod_Serv_Serie)
                End Sub, Linhas)
        Next
        Assert.Contains(3, Servidor.Valores(Servidor.Comandos.FindIndex(Function(C) C.Contains("[View_Prod_Serv_Series]"))).Values)
    End Sub

    ''' <summary>
    ''' A lot and a serial number typed on a purchase are registered for the product (Prod_Serv_Lote, Prod_Serv_Serie, the
    ''' serial number available) and the item's rows keep their keys, the item's and the movement's: the lot and serial
    ''' searches (View_Prod_Serv_Lotes, View_Prod_Serv_Series), the stock and the reports join on them.
    ''' </summary>
    <Fact>
    Public Sub Lote_E_Serie_Digitados_Na_Compra_Sao_Cadastrados_E_Ligados_Ao_Item()
        Dim Servidor = Lote_Item_Testes.Compra_Gravada(2D,
            Sub(Compra, Item)
                Dim Lotes As New Classe_Movimento_Item_Lote(Item)
                Lotes.Nova_Linha()
                Lotes.Linha.Lote = "L1"
                Lotes.Linha.Quantidade_Itens = 2D
                Lotes.Gravar_Linha()
                Dim Series As New Classe_Movimento_Item_Serie(Item)
                Series.Linha.Serie = "S1"
                Series.Gravar_Linha()
            End Sub)

        Dim Movimento = Servidor.Inserida("Movimento"), Linha_Item = Servidor.Inserida("View_Movimento_Prod_Serv")
        Dim Lote = Servidor.Inserida("Prod_Serv_Lote"), Serie = Servidor.Inserida("Prod_Serv_Serie")
        Assert.Equal({"L1", "5"}, {Lote("Lote"), Lote("Ordem_Prod_Serv")}.Select(Function(V) CStr(V)))
        Assert.Equal({"S1", "5", "True"}, {Serie("Serie"), Serie("Ordem_Prod_Serv"), Serie("Disponivel")}.Select(Function(V) CStr(V)))
        For Each Par In {Tuple.Create(Servidor.Inserida("View_Movimento_Prod_Serv_Lote"), "Ordem_Prod_Serv_Lote", Lote), Tuple.Create(Servidor.Inserida("View_Movimento_Prod_Serv_Serie"), "Ordem_Prod_Serv_Serie", Serie)}
            Assert.Equal(Par.Item3("Ordem"), Par.Item1(Par.Item2))
            Assert.Equal(Linha_Item("Ordem"), Par.Item1("Ordem_Movimento_Prod_Serv"))
            Assert.Equal(Movimento("Ordem"), Par.Item1("Ordem_Movimento"))
        Next
    End Sub

    ''' <summary>
    ''' The save marks an item's lot and serial number as the item counts in the stock: a sale effected takes serial number 7
    ''' (no longer available) and its lot counts; undoing its stock gives the serial number back and the lot stops counting;
    ''' an entry (a return) effected makes the serial number available again.
    ''' </summary>
    <Fact>
    Public Sub Serie_E_Lote_Marcados_Pela_Saida_E_Pela_Entrada_Efetivadas()
        Dim Serie_Registrada As New Prod_Serv_Serie With {.Ordem = 7, .Ordem_Prod_Serv = 5, .Serie = "S1", .Disponivel = True}
        Dim Disponivel As New List(Of Boolean), Lote_Conta As New List(Of Decimal)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                For Each Movimento In New Classe_Movimento() {New Classe_Movimento_Saida_Tela_Saida, New Classe_Movimento_Entrada_Tela_Entrada}
                    Movimento.Nova_Linha()
                    Movimento.Contexto_Linha.Set(Of Prod_Serv_Serie)().Attach(Serie_Registrada)
                    Dim Item = Movimento.Controlador_Itens.Instanciar_Linha()
                    Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                    Item.Quantidade = 1D
                    Dim Lote As New View_Movimento_Prod_Serv_Lote With {.Lote = "L1", .Ordem_Prod_Serv_Lote = 9, .Quantidade_Itens = 1D}
                    Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Add(Lote)
                    Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Add(New View_Movimento_Prod_Serv_Serie With {.Serie = "S1", .Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Serie = 7})
                    Movimento.Controlador_Itens.Lista_Adiciona_Linha(Item)
                    Classe_Movimento.Marcar_Estoque_Efetivado(Movimento.Linha, Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)
                    Movimento.Gravar()
                    Disponivel.Add(Serie_Registrada.Disponivel)
                    Lote_Conta.Add(Lote.Estoque_Efetivado)
                    If TypeOf Movimento Is Classe_Movimento_Saida_Tela_Saida Then
                        Assert.True(Movimento.Efetiva_Estoque(True, False).Result)
                        Disponivel.Add(Serie_Registrada.Disponivel)
                        Lote_Conta.Add(Lote.Estoque_Efetivado)
                        Serie_Registrada.Disponivel = False
                    End If
                    Movimento.Contexto_Linha.Entry(Serie_Registrada).State = System.Data.Entity.EntityState.Detached
                Next
            End Sub)

        Assert.Equal({False, True, True}, Disponivel)
        Assert.Equal({1D, 0D, 1D}, Lote_Conta)
    End Sub

    ''' <summary>
    ''' The ESTOQUE button effects the stock of a sale's written item (Estoque_Det) and marks it as the save does: its lot
    ''' L1 counts its 4, its serial number 7 is taken, no longer available, and the movement's search row, which the
    ''' movement searches and the cashier's list of sales to receive read, is effected too.
    ''' </summary>
    <Fact>
    Public Sub Estoque_Efetivado_Pelo_Botao_Marca_O_Lote_E_A_Serie_Do_Item()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 5, .Ordem_Prod_Serv = 5, .Quantidade = 4D}}},
            {"Movimento", {New Movimento With {.Ordem = 5}}},
            {"View_Movimento_Prod_Serv_Lote", {New View_Movimento_Prod_Serv_Lote With {.Ordem = 21, .Ordem_Movimento = 5, .Ordem_Movimento_Prod_Serv = 11, .Ordem_Prod_Serv_Lote = 9, .Lote = "L1", .Quantidade_Itens = 4D}}},
            {"View_Movimento_Prod_Serv_Serie", {New View_Movimento_Prod_Serv_Serie With {.Ordem = 31, .Ordem_Movimento = 5, .Ordem_Movimento_Prod_Serv = 11, .Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Serie = 7, .Serie = "S1"}}},
            {"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 7, .Ordem_Prod_Serv = 5, .Serie = "S1", .Disponivel = True}}},
            {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 5, .Ordem_Movimento = 5}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Dim Item = Venda.Controlador_Itens.Instanciar_Linha()
                Item.Linha_Banco_Dados.Ordem = 11
                Item.Linha_Banco_Dados.Ordem_Prod_Serv = 5
                Item.Quantidade = 4D
                Venda.Estoque_Det_De_Item(Item).Salva()
            End Sub, Linhas)

        Assert.Equal(4D, Servidor.Atualizada("View_Movimento_Prod_Serv_Lote")("@0"))
        Assert.Equal(1D, Servidor.Atualizada("View_Movimento_Prod_Serv_Serie")("@0"))
        Assert.Equal(False, Servidor.Atualizada("Prod_Serv_Serie")("@0"))
        Dim Marcada = Servidor.Comandos.FindIndex(Function(C) C.StartsWith("UPDATE [dbo].[View_Movimento_Pesquisa]"))
        Assert.Contains("[Estoque_Efetivado] = @0", Servidor.Comandos(Marcada))
        Assert.Equal(True, Servidor.Valores(Marcada)("@0"))
    End Sub

    ''' <summary>
    ''' A written sale and a written purchase read again, their item 11 effected with the ESTOQUE button (Estoque_Det), undone
    ''' on the same screen (Desefetivar) and effected again: each step writes the item's count (4, 0, 4), its serial number's
    ''' and its movement's, as after the movement is read again; the movement undone before is no longer marked so, nor its search row.
    ''' </summary>
    <Fact>
    Public Sub Estoque_Do_Botao_Desfeito_E_Refeito_Na_Mesma_Tela_E_Gravado()
        For Each Entrada In {False, True}
            Dim Linhas As New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 5, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = If(Entrada, "E", "S"), .Desefetivado_Estoque = True}}},
                {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 5, .Ordem_Movimento = 5, .Desefetivado = True}}},
                {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 5, .Ordem_Prod_Serv = 5, .Quantidade = 4D}}},
                {"View_Movimento_Prod_Serv_Serie", {New View_Movimento_Prod_Serv_Serie With {.Ordem = 31, .Ordem_Movimento = 5, .Ordem_Movimento_Prod_Serv = 11, .Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Serie = 7, .Serie = "S1"}}}}
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Movimento As Classe_Movimento = If(Entrada, New Classe_Movimento_Entrada_Tela_Entrada, CType(New Classe_Movimento_Saida_Tela_Saida, Classe_Movimento))
                    Movimento.Nova_Linha()
                    Assert.True(Movimento.Acha1(5L))
                    Movimento.Estoque_Det_De_Item(Movimento.Controlador_Itens.Lista_Det.Single()).Salva()
                    If Entrada Then Classe_Movimento_Tela_Saida.Desefetivar(Movimento, Nothing).Wait() Else DirectCast(Movimento, Classe_Movimento_Saida_Tela_Saida).Desefetivar_Movimento(False).Wait()
                    Movimento.Estoque_Det_De_Item(Movimento.Controlador_Itens.Lista_Det.Single()).Salva()
                End Sub, Linhas)

            Dim Escritos = Function(Tabela As String, Coluna As String) Servidor.Comandos.Select(Function(C) Text.RegularExpressions.Regex.Match(C, "^UPDATE \[dbo\]\.\[" & Tabela & "\].*?\[" & Coluna & "\] = (@\d+)", Text.RegularExpressions.RegexOptions.Singleline)).
                                   Select(Function(M, I) If(M.Success, Servidor.Valores(I)(M.Groups(1).Value), Nothing)).Where(Function(V) V IsNot Nothing).ToList()
            Assert.Equal(New Object() {4D, 0D, 4D}, Escritos("View_Movimento_Prod_Serv", "Estoque_Efetivado"))
            Assert.Equal(New Object() {1D, 0D, 1D}, Escritos("View_Movimento_Prod_Serv_Serie", "Estoque_Efetivado"))
            Assert.Equal(New Object() {True, False, True}, Escritos("Movimento", "Efetivado_Estoque"))
            Assert.Equal(False, Escritos("Movimento", "Desefetivado_Estoque").Last())
            Assert.Equal(False, Escritos("View_Movimento_Pesquisa", "Desefetivado").Last())
        Next
    End Sub

    ''' <summary>
    ''' A written sale and a written purchase read again (item 11: lots A1 and B1, serial numbers S1 and S2) and saved twice
    ''' on one controller: B1 and S1 taken out of the item ("Remover", "Apagar") and C1 added, then all its lots ("Remover
    ''' Todos"). Both saves write: each row taken out is deleted once, and S1 (serial number 7) no longer counts, available
    ''' again after the sale, no longer after the purchase.
    ''' </summary>
    <Fact>
    Public Sub Lotes_E_Series_Retirados_Do_Item_Gravado_Sao_Apagados()
        For Each Entrada In {False, True}
            Dim Linhas As New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = If(Entrada, "E", "S")}}},
                {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 1, .Ordem_Prod_Serv = 5, .Quantidade = 2D, .Estoque_Efetivado = 2D}}},
                {"View_Movimento_Prod_Serv_Lote", {21, 22}.Select(Function(O) New View_Movimento_Prod_Serv_Lote With {.Ordem = O, .Ordem_Movimento = 1, .Ordem_Movimento_Prod_Serv = 11, .Ordem_Prod_Serv_Lote = O, .Lote = "AB".Chars(O - 21) & "1", .Quantidade_Itens = 1D, .Estoque_Efetivado = 1D}).ToList()},
                {"View_Movimento_Prod_Serv_Serie", {31, 32}.Select(Function(O) New View_Movimento_Prod_Serv_Serie With {.Ordem = O, .Ordem_Movimento = 1, .Ordem_Movimento_Prod_Serv = 11, .Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Serie = O - 24, .Serie = "S" & (O - 30), .Estoque_Efetivado = 1D}).ToList()},
                {"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 7, .Ordem_Prod_Serv = 5, .Serie = "S1", .Disponivel = Entrada}}}}
            Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Dim Movimento As Classe_Movimento = If(Entrada, New Classe_Movimento_Entrada_Tela_Entrada, CType(New Classe_Movimento_Saida_Tela_Saida, Classe_Movimento))
                    Movimento.Nova_Linha()
                    Assert.True(Movimento.Acha1(1L))
                    Dim Item = Movimento.Controlador_Itens.Lista.Single()
                    Dim Lotes = Item.Controlador_Movimento_Item_Lote, Series = Item.Controlador_Movimento_Item_Serie
                    Lotes.Apagar_Lote(Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Single(Function(L) L.Lote = "B1"))
                    Series.Apagar_Serie(Series.Lista.Single(Function(S) S.Serie = "S1"))
                    Lotes.Linha.Lote = "C1"
                    Lotes.Linha.Quantidade_Itens = 1D
                    Lotes.Gravar_Linha()
                    Movimento.Gravar()
                    Lotes.Apagar_Lista()
                    Movimento.Gravar()
                End Sub, Linhas)

            Dim Apagadas = Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("DELETE"), CInt(Servidor.Valores(I)("@0")), 0)).Where(Function(O) O <> 0)
            Assert.Equal({21, 22, 31, CInt(Servidor.Inserida("View_Movimento_Prod_Serv_Lote")("Ordem"))}.OrderBy(Function(O) O), Apagadas.OrderBy(Function(O) O))
            Assert.Equal(Not Entrada, Servidor.Atualizada("Prod_Serv_Serie")("@0"))
        Next
    End Sub

End Class
