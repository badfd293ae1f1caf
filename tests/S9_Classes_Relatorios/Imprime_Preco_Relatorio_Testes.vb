Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Imprime_Preco_Relatorio_Testes

    <Fact>
    Public Sub Lista_Traz_Os_Precos_Das_Tabelas_Na_Ordem_Escolhida()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Codigo = "10", .Nome = "Arroz", .Ordem_Classe = 7},
                        New Prod_Serv With {.Ordem = 2, .Codigo = "20", .Nome = "Feijão"},
                        New Prod_Serv With {.Ordem = 3, .Codigo = "30", .Nome = "Sal"}}
        Dim Precos = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 4, .Preco = 5.5D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 9, .Preco = 6D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 2, .Ordem_Tabela_Preco = 4, .Preco = 8D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 3, .Ordem_Tabela_Preco = 5, .Preco = 1D}}

        Dim Linhas = Classe_Imprime_Preco_Relatorio.Monta_Linhas(Produtos, Precos, {9, 4}, True, Function(Tipo, Ordem) If(Tipo = "Classe" AndAlso Ordem = 7, "Grãos", ""))

        Assert.Equal({"10", "20"}, Linhas.Select(Function(L) L.Codigo))
        Assert.Equal({6D, 5.5D}, {Linhas(0).Preco1, Linhas(0).Preco2})
        Assert.Equal({0D, 8D}, {Linhas(1).Preco1, Linhas(1).Preco2})
        Assert.Equal("Grãos", Linhas(0).Classe)
        Assert.Equal(3, Classe_Imprime_Preco_Relatorio.Monta_Linhas(Produtos, Precos, {9, 4}, False).Count)
    End Sub

    <Fact>
    Public Sub Colunas_Seguem_A_Ordem_Limite_De_Tabelas_E_Largura_Do_Papel()
        Dim Controlador As New Classe_Imprime_Preco_Relatorio
        Controlador.Campos_Basicos(1).Selecionado = True
        Controlador.Adiciona_Campos()
        Controlador.Campos_Basicos(0).Selecionado = True
        For Tabela = 1 To 5
            Assert.Equal("", Controlador.Adiciona_Tabela(Tabela, "T" & Tabela))
        Next
        Assert.NotEqual("", Controlador.Adiciona_Tabela(6, "T6"))
        Assert.NotEqual("", Controlador.Adiciona_Tabela(2, "T2"))
        Controlador.Adiciona_Campos()

        Assert.Equal({"Nome", "Código", "T1", "T2", "T3", "T4", "T5"}, Controlador.Lista_Tela_Selecionados.Select(Function(C) C.Nome_Campo))
        ' 8 + 2.5 + 5 x 2.5 = 23 cm with 0.5 cm between 7 columns: 26 cm, past the 18.9 cm of A4 standing.
        Controlador.Campos_Impressao.Espaco_Entre_Linhas = 0.5D
        Assert.False(Controlador.Verifica_Tamanho_Limite_Campos())
        Assert.Equal({False, False, False, False, True, True, True}, Controlador.Lista_Tela_Selecionados.Select(Function(C) C.Apresentar_Erro_Numero_Caracteres))
        Controlador.Campos_Impressao.Formato_Selecionado = Controlador.Campos_Impressao.Formato("A4 Paisagem")
        Assert.True(Controlador.Verifica_Tamanho_Limite_Campos())
    End Sub

    <Fact>
    Public Sub Arquivos_Das_Balancas_Trazem_Os_Produtos_Vendidos_Por_Peso()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Codigo = "123", .Nome = "Queijo Prato Fatiado Especial", .Vendido_Por_Peso = True},
                        New Prod_Serv With {.Ordem = 2, .Codigo = "124", .Nome = "Arroz 5 kg"}}
        Dim Precos = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 1, .Ordem_Tabela_Preco = 3, .Preco = 45.9D},
                      New Prod_Serv_Precos With {.Ordem_Prod_Serv = 2, .Ordem_Tabela_Preco = 3, .Preco = 20D}}
        Dim Erros As New List(Of String)

        Assert.Equal({"000123PQueijo Prato Fatiado E0004590000"}, Classe_Imprime_Preco_Relatorio.Monta_Linhas_Balanca(Produtos, Precos, 3, False, False, Erros))
        Assert.Equal({"010000123004590000Queijo Prato Fatiado Espe"}, Classe_Imprime_Preco_Relatorio.Monta_Linhas_Balanca(Produtos, Precos, 3, True, False, Erros))
        Assert.Empty(Erros)
    End Sub

    <Fact>
    Public Sub Balanca_Deixa_De_Fora_Codigo_Nao_Numerico_E_Preco_Que_Nao_Cabe()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Codigo = "QJ10", .Nome = "Queijo", .Vendido_Por_Peso = True},
                        New Prod_Serv With {.Ordem = 2, .Codigo = "1234567", .Nome = "Presunto", .Vendido_Por_Peso = True},
                        New Prod_Serv With {.Ordem = 3, .Codigo = "7", .Nome = "Picanha", .Vendido_Por_Peso = True}}
        Dim Precos = {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 3, .Ordem_Tabela_Preco = 1, .Preco = 10000D}}
        Dim Erros As New List(Of String)

        Assert.Empty(Classe_Imprime_Preco_Relatorio.Monta_Linhas_Balanca(Produtos, Precos, 1, True, False, Erros))
        Assert.Equal(3, Erros.Count)
        ' R$ 10.000,00 passes the 6 digits of Toledo's price and fits the 7 of Filizola's.
        Assert.Equal({"000007P" & "Picanha".PadRight(22) & "1000000000"}, Classe_Imprime_Preco_Relatorio.Monta_Linhas_Balanca(Produtos, Precos, 1, False, False, New List(Of String)))
    End Sub

End Class
