Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Expedicao_Testes

    ''' <summary>
    ''' Sale 101: 1001 x 2 and lot product 2001 x 3 with lot L-01 x 3, its operation asking for lots at the expedition. Its
    ''' "Conferir" on 2001 opens the lot panel, which gathers the other items' lots apart: 2001 keeps L-01, the panel's count
    ''' check finds none missing and 2001 is checked. Read by product, 2001 is checked by the sale's lots; read again in the reader mode, L-99 is refused for 2001, L-01 typed again
    ''' on it is read; L-99 refused again, the next code, 1001, typed over the 2001 line is read on a new line, renaming no
    ''' item; L-01 is accepted and the sale, all checked, is released.
    ''' </summary>
    <Fact>
    Public Sub Venda_Com_Lote_E_Conferida_Pelos_Lotes_Da_Venda()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Expedicao As New Classe_Movimento_Expedicao
                Dim Itens = Expedicao.Controlador_Movimento.Controlador_Itens
                Dim Ler = Sub(Codigo As String, Qtde As Decimal, Lote As String)
                              Itens.Linha.Linha_Banco_Dados.Codigo = Codigo
                              Expedicao.Localiza_Produto_Lista_Conferencia(Codigo, S9_Ambiente.Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie)
                              Itens.Linha.Linha_Banco_Dados.Qtde_Conferir = Qtde
                              DirectCast(Itens.Linha, Movimento_Item_Saida).Lote = Lote
                              Expedicao.Confirmar_Item_Conferencia(Itens.Linha)
                          End Sub
                Expedicao.Controlador_Movimento.Carregar_Movimento_Completo(101).Wait()
                Dim Item = Itens.Lista.First(Function(I) I.Linha_Banco_Dados.Codigo = "2001")
                Item.Controlador_Movimento_Item_Lote.Lista_Utilizados.Clear()
                For Each Outro In Itens.Lista_Tipo.Where(Function(I) I IsNot Item)
                    Item.Controlador_Movimento_Item_Lote.Lista_Utilizados.AddRange(Outro.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote)
                Next
                Assert.Equal(0D, Item.Linha_Banco_Dados.Quantidade_Falta_Lote)
                Item.Linha_Banco_Dados.Qtde_Conferir = Item.Linha_Banco_Dados.Quantidade
                Expedicao.Confirmar_Item_Conferencia(Item)
                Expedicao.Controlador_Movimento.Carregar_Movimento_Completo(101).Wait()
                Ler("2001", 3D, "")
                Expedicao.Controlador_Movimento.Carregar_Movimento_Completo(101).Wait()
                Assert.Equal("Item Conferido Lotes", Assert.Throws(Of Campo_Incorreto)(Sub() Ler("2001", 1D, "L-99")).Nome_Campo)
                DirectCast(Itens.Linha, Movimento_Item_Saida).Lote = "L-01"
                Expedicao.Confirmar_Item_Conferencia(Itens.Linha)
                Assert.Equal("Item Conferido Lotes", Assert.Throws(Of Campo_Incorreto)(Sub() Ler("2001", 1D, "L-99")).Nome_Campo)
                Ler("1001", 2D, "")
                For Each Vez In {1, 2}
                    Ler("2001", 1D, "L-01")
                Next
                Assert.Equal({"1001", "2001"}, Itens.Lista.Select(Function(I) I.Linha_Banco_Dados.Codigo))
                Expedicao.Confirmar_Item_Conferencia().Wait()
                Assert.Equal("", Expedicao.Mensagem_Erro)
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S"}}},
                {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 1, .Ordem_Movimento = 1, .Ordem_Operacao = 4}}},
                {"Operacoes", {New Operacoes With {.Ordem = 4, .Entrada_Saida = "S", .Lotes_Tela_Expedicao = True}}},
                {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 1, .Numero_Linha = 1, .Codigo = "1001", .Tipo = "N", .Quantidade = 2D},
                                              New View_Movimento_Prod_Serv With {.Ordem = 12, .Ordem_Movimento = 1, .Numero_Linha = 2, .Codigo = "2001", .Tipo = "L", .Quantidade = 3D}}},
                {"View_Movimento_Prod_Serv_Lote", {New View_Movimento_Prod_Serv_Lote With {.Ordem = 21, .Ordem_Movimento = 1, .Ordem_Movimento_Prod_Serv = 12, .Lote = "L-01", .Quantidade_Itens = 3D}}}})
        Dim Liberada = Servidor.Comandos.FindLastIndex(Function(C) C.StartsWith("UPDATE [dbo].[Movimento]") AndAlso C.Contains("[Situacao_Expedicao]"))
        Assert.Contains(CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.Liberado)), Servidor.Valores(Liberada).Values)
    End Sub

    ''' <summary>
    ''' Sale 101, effected, its operation asking for serial numbers and lots at the expedition: serial product 3001 x 1 and lot
    ''' product 2001 x 2. On 3001's panel S-3, not in the branch's stock, is refused; once in stock it is added; on 2001's panel
    ''' L1 x 2; both checked and written: the rows are written with their items, counting in the stock (L1 takes 2), and S-3
    ''' is taken.
    ''' </summary>
    <Fact>
    Public Sub Series_E_Lotes_Dos_Paineis_Sao_Gravados_Com_A_Expedicao()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S", .Efetivado_Estoque = True}}},
            {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 1, .Ordem_Movimento = 1, .Ordem_Operacao = 4}}},
            {"Operacoes", {New Operacoes With {.Ordem = 4, .Entrada_Saida = "S", .Series_Tela_Expedicao = True, .Lotes_Tela_Expedicao = True}}},
            {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 12, .Ordem_Movimento = 1, .Numero_Linha = 1, .Codigo = "2001", .Tipo = "L", .Ordem_Prod_Serv = 6, .Quantidade = 2D, .Estoque_Efetivado = 2D},
                                          New View_Movimento_Prod_Serv With {.Ordem = 13, .Ordem_Movimento = 1, .Numero_Linha = 2, .Codigo = "3001", .Tipo = "S", .Ordem_Prod_Serv = 7, .Quantidade = 1D, .Estoque_Efetivado = 1D}}},
            {"Prod_Serv_Lote", {New Prod_Serv_Lote With {.Ordem = 21, .Ordem_Prod_Serv = 6, .Lote = "L1"}}},
            {"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 31, .Ordem_Prod_Serv = 7, .Serie = "S-3", .Disponivel = True}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Expedicao As New Classe_Movimento_Expedicao
                Expedicao.Controlador_Movimento.Carregar_Movimento_Completo(101).Wait()
                Dim Lote = Expedicao.Controlador_Movimento.Controlador_Itens.Lista(0), Serie = Expedicao.Controlador_Movimento.Controlador_Itens.Lista(1)
                Serie.Controlador_Movimento_Item_Serie.Localiza("S-3", False)
                Assert.Equal("Série", Assert.Throws(Of Campo_Incorreto)(Sub() Serie.Controlador_Movimento_Item_Serie.Gravar_Linha()).Nome_Campo)
                Linhas.Add("View_Prod_Serv_Series", {New View_Prod_Serv_Series With {.Ordem = 31, .Ordem_Prod_Serv = 7, .Ordem_Filial = 3, .Serie = "S-3"}})
                Serie.Controlador_Movimento_Item_Serie.Localiza("S-3", False)
                Serie.Controlador_Movimento_Item_Serie.Gravar_Linha()
                Lote.Controlador_Movimento_Item_Lote.Linha.Lote = "L1"
                Lote.Controlador_Movimento_Item_Lote.Linha.Quantidade_Itens = 2D
                Lote.Controlador_Movimento_Item_Lote.Gravar_Linha()
                For Each Item In {Lote, Serie}
                    Item.Linha_Banco_Dados.Qtde_Conferir = Item.Linha_Banco_Dados.Quantidade
                    Expedicao.Confirmar_Item_Conferencia(Item)
                Next
                Expedicao.Confirmar_Item_Conferencia().Wait()
                Assert.Equal("", Expedicao.Mensagem_Erro)
            End Sub, Linhas)
        Dim Lote_Gravado = Servidor.Inserida("View_Movimento_Prod_Serv_Lote"), Serie_Gravada = Servidor.Inserida("View_Movimento_Prod_Serv_Serie")
        Assert.Equal(New Object() {12, 21, 2D}, {Lote_Gravado("Ordem_Movimento_Prod_Serv"), Lote_Gravado("Ordem_Prod_Serv_Lote"), Lote_Gravado("Estoque_Efetivado")})
        Assert.Equal(New Object() {13, 31, 1D}, {Serie_Gravada("Ordem_Movimento_Prod_Serv"), Serie_Gravada("Ordem_Prod_Serv_Serie"), Serie_Gravada("Estoque_Efetivado")})
        Assert.Equal(False, Servidor.Atualizada("Prod_Serv_Serie")("@0"))
    End Sub

    ''' <summary>
    ''' Sale 101: 1001 x 2, lot product 2001 x 3 and serial product 3001 x 2 (S-1, S-2). "Conferir" on 3001 opens its serial
    ''' panel, which gathers the other items' serial numbers apart: 3001 keeps S-1 and S-2. By product, 2001 is read; in the
    ''' reader mode S-9 is refused for 3001. Each time the grade code 5000 is typed over the current line (the box gives it
    ''' to the line), is refused as incomplete and shown on a new line: 2001 and 3001 keep their code, complete code and name,
    ''' in the list the checklist prints, and 1001 read next is read.
    ''' </summary>
    <Fact>
    Public Sub Codigo_De_Grade_Nao_Muda_O_Item_Da_Venda()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Expedicao As New Classe_Movimento_Expedicao With {.Validar_Series_Informadas = True}
                Dim Itens = Expedicao.Controlador_Movimento.Controlador_Itens
                Expedicao.Controlador_Movimento.Carregar_Movimento_Completo(101).Wait()
                Dim Serie = Itens.Lista.Last()
                Serie.Controlador_Movimento_Item_Serie.Lista_Utilizados.Clear()
                For Each Outro In Itens.Lista_Tipo.Where(Function(I) I IsNot Serie)
                    Serie.Controlador_Movimento_Item_Serie.Lista_Utilizados.AddRange(Outro.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie)
                Next
                Assert.Equal({"S-1", "S-2"}, Serie.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Select(Function(S) S.Serie))
                For Each Codigo In {"2001", "3001"}
                    Itens.Linha.Linha_Banco_Dados.Codigo = Codigo
                    Expedicao.Localiza_Produto_Lista_Conferencia(Codigo, S9_Ambiente.Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie)
                    If Codigo = "3001" Then
                        Assert.Equal("", DirectCast(Itens.Linha, Movimento_Item_Saida).Serie)
                        DirectCast(Itens.Linha, Movimento_Item_Saida).Serie = "S-9"
                        Assert.Throws(Of Campo_Incorreto)(Sub() Expedicao.Confirmar_Item_Conferencia(Itens.Linha))
                    End If
                    Itens.Linha.Linha_Banco_Dados.Codigo = "5000"
                    Dim Grade = Assert.Throws(Of S9_Excecao.Excecoes.Movimento.Codigo_Incompleto_Grade)(Sub() S9_Utilitarios_Dados.Funcoes_Util_Dados.Encontra_Produto("5000"))
                    Expedicao.Libera_Item_Localizado("5000")
                    Itens.Linha.Linha_Banco_Dados.Codigo_Completo = Grade.Codigo_Prod_Serv
                    Itens.Linha.Linha_Banco_Dados.Nome = Grade.Nome_Prod_Serv
                    Assert.Equal("5000", Itens.Linha.Linha_Banco_Dados.Codigo)
                Next
                Itens.Linha.Linha_Banco_Dados.Codigo = "1001"
                Expedicao.Localiza_Produto_Lista_Conferencia("1001", S9_Ambiente.Enumerador.Teclado_Leitor_Contagem.Produto_Serv_Serie)
                Assert.Equal("1001", Itens.Linha.Linha_Banco_Dados.Codigo)
                Assert.Equal({"1001 1001 Camisa", "2001 2001 Arroz", "3001 3001 Fogao"},
                             Itens.Lista_Produtos_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Codigo & " " & I.Linha_Banco_Dados.Codigo_Completo & " " & I.Linha_Banco_Dados.Nome))
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New Movimento With {.Ordem = 1, .Sequencia = 101, .Ordem_Filial = 3, .Entrada_Saida = "S"}}},
                {"View_Movimento_Pesquisa", {New View_Movimento_Pesquisa With {.Ordem = 1, .Ordem_Movimento = 1, .Ordem_Operacao = 4}}},
                {"Operacoes", {New Operacoes With {.Ordem = 4, .Entrada_Saida = "S", .Series_Tela_Expedicao = True}}},
                {"Prod_Serv", {New Prod_Serv With {.Ordem = 50, .Codigo = "5000", .Tipo = "G", .Nome = "Camiseta grade"}}},
                {"View_Movimento_Prod_Serv", {New View_Movimento_Prod_Serv With {.Ordem = 11, .Ordem_Movimento = 1, .Numero_Linha = 1, .Codigo = "1001", .Codigo_Completo = "1001", .Nome = "Camisa", .Tipo = "N", .Quantidade = 2D},
                                              New View_Movimento_Prod_Serv With {.Ordem = 12, .Ordem_Movimento = 1, .Numero_Linha = 2, .Codigo = "2001", .Codigo_Completo = "2001", .Nome = "Arroz", .Tipo = "L", .Quantidade = 3D},
                                              New View_Movimento_Prod_Serv With {.Ordem = 13, .Ordem_Movimento = 1, .Numero_Linha = 3, .Codigo = "3001", .Codigo_Completo = "3001", .Nome = "Fogao", .Tipo = "S", .Quantidade = 2D}}},
                {"View_Movimento_Prod_Serv_Serie", {New View_Movimento_Prod_Serv_Serie With {.Ordem = 31, .Ordem_Movimento = 1, .Ordem_Movimento_Prod_Serv = 13, .Serie = "S-1"},
                                                    New View_Movimento_Prod_Serv_Serie With {.Ordem = 32, .Ordem_Movimento = 1, .Ordem_Movimento_Prod_Serv = 13, .Serie = "S-2"}}}})
    End Sub

End Class
