Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Fracionamento_Movimento_Testes

    <Fact>
    Public Sub Fracionar_Exige_Produto_E_Da_A_Quantidade_Vezes_A_Do_Fracionado()
        Dim Fracionamento As New Classe_Movimento_Prod_Serv_Fracionamento
        Assert.Equal("Produto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Fracionamento.Fracionar()).Nome_Campo)
        Assert.Equal(36D, Classe_Movimento_Prod_Serv_Fracionamento.Quantidade_Fracionada(3D, New Produto_Fracionado With {.Quantidade = 12D}))
    End Sub

    ''' <summary>
    ''' After a split of 2, Limpar empties the quantity box, whose text the screen's binding gives to Qtd through its type's
    ''' converter: the quantity is empty and Fracionar refuses it on "Quantidade".
    ''' </summary>
    <Fact>
    Public Sub Quantidade_Limpa_Recusa_O_Fracionamento()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Fracionamento As New Classe_Movimento_Prod_Serv_Fracionamento With {.Ordem_Produto = 1, .Qtd = 2D}
                Fracionamento.Qtd = ComponentModel.TypeDescriptor.GetConverter(GetType(Classe_Movimento_Prod_Serv_Fracionamento).GetProperty("Qtd").PropertyType).ConvertFrom("")
                Assert.Equal("Quantidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Fracionamento.Fracionar()).Nome_Campo)
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"View_Prod_Serv_Fracionamento", {New S9_Classe_Dados.View_Prod_Serv_Fracionamento With {.Ordem_Prod_Serv = 1, .Ordem_Prod_Serv_Fracionado = 2, .Quantidade = 12D}}}})
    End Sub

    ''' <summary>
    ''' Product 1 fractioned into 2 x 12, quantity 2, then 3 on the same screen: each exit and entry written takes the
    ''' branch's next number (the highest the server gives, none here, plus one), on the movement and its search row.
    ''' </summary>
    <Fact>
    Public Sub Saidas_E_Entradas_Do_Fracionamento_Recebem_O_Numero_Seguinte_Da_Filial()
        Dim Erro As String = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem_Cli_For = 9
                Dim Fracionamento As New Classe_Movimento_Prod_Serv_Fracionamento With {.Ordem_Produto = 1}
                Dim Feito As New Threading.ManualResetEventSlim
                AddHandler Fracionamento.Concluido, Sub() Feito.Set()
                AddHandler Fracionamento.Produto_Sem_Fracionamento, Sub(Mensagem)
                                                                        Erro = Mensagem
                                                                        Feito.Set()
                                                                    End Sub
                For Each Quantidade In {2D, 3D}
                    Feito.Reset()
                    Fracionamento.Qtd = Quantidade
                    Fracionamento.Fracionar()
                    Assert.True(Feito.Wait(60000))
                Next
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"View_Prod_Serv_Fracionamento", {New S9_Classe_Dados.View_Prod_Serv_Fracionamento With {.Ordem_Prod_Serv = 1, .Ordem_Prod_Serv_Fracionado = 2, .Quantidade = 12D}}},
                {"Prod_Serv", {New S9_Classe_Dados.Prod_Serv With {.Ordem = 1, .Codigo = "2001"}, New S9_Classe_Dados.Prod_Serv With {.Ordem = 2, .Codigo = "2002"}}}})
        Assert.Null(Erro)
        Dim Gravados = Function(Tabela As String) Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[" & Tabela & "]("), Servidor.Valores(I), Nothing)).Where(Function(V) V IsNot Nothing).ToList()
        Assert.Equal({1, 1, 1, 1}, Gravados("Movimento").Select(Function(V) CInt(V("Sequencia"))))
        Assert.Equal({"1", "1", "1", "1"}, Gravados("View_Movimento_Pesquisa").Select(Function(V) CStr(V("Numero"))))
    End Sub

End Class
