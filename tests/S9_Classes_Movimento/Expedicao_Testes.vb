Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Expedicao_Testes

    ''' <summary>
    ''' Sale 101: 1001 x 2 and lot product 2001 x 3 with lot L-01 x 3, its operation asking for lots at the expedition. Read by
    ''' product, 2001 is checked by the sale's lots; read again in the reader mode, L-99 is refused for 2001, L-01 typed again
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

End Class
