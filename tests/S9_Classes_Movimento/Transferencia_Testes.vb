Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Transferencia_Testes

    <Fact>
    Public Sub Transferencia_Exige_Outra_Filial_E_Itens_Com_Quantidade()
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Transferencia.Validar_Destino(1, 0))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Saida_Tela_Transferencia.Validar_Destino(1, 1))
        Classe_Saida_Tela_Transferencia.Validar_Destino(1, 2)

        Dim Com_Quantidade As New Movimento_Item_Saida With {.Quantidade = 2}
        Dim Sem_Quantidade As New Movimento_Item_Saida With {.Quantidade = 0}
        Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Saida_Tela_Transferencia.Validar_Itens_Transferencia(New List(Of Movimento_Item)))
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Saida_Tela_Transferencia.Validar_Itens_Transferencia({Com_Quantidade, Sem_Quantidade}))
        Classe_Saida_Tela_Transferencia.Validar_Itens_Transferencia({Com_Quantidade})
    End Sub

    <Fact>
    Public Sub Transferencia_Cujo_Movimento_Nao_Grava_Para_Com_O_Erro_E_Nao_Grava_A_Transferencia()
        Dim Transferencia As New Classe_Saida_Tela_Transferencia(False)
        Transferencia.Linha = New S9_Classe_Dados.Movimento With {.Ordem_Filial = 1}
        Transferencia.Controlador_Saida_Transferencia.Linha = New S9_Classe_Dados.Movimento_Transferencias With {.Ordem_Filial_Para = 2}
        Transferencia.Controlador_Itens.Lista_Adiciona_Linha(New Movimento_Item_Saida With {.Quantidade = 0})

        Assert.Equal("Quantidade", Assert.Throws(Of Campo_Incorreto)(Sub() Transferencia.Iniciar_Transferencia()).Nome_Campo)
        Assert.Equal(0, Transferencia.Controlador_Saida_Transferencia.Linha.Ordem_Movimento)
    End Sub

    ''' <summary>A transfer whose movement is written in memory: the written items are what the movement's writing takes.</summary>
    Private Class Transferencia_Sem_Banco
        Inherits Classe_Saida_Tela_Transferencia
        Public ReadOnly Gravados As New List(Of S9_Classe_Dados.View_Movimento_Prod_Serv)
        Public Sub New()
            MyBase.New(False)
        End Sub
        Public Overrides Sub Gravar_Linha()
            Gravados.Clear()
            Gravados.AddRange(Linhas_Estoque(Linha, Controlador_Itens.Lista_Sem_Excluidos))
        End Sub
    End Class

    Private Shared Function Linhas_Estoque(Movimento As S9_Classe_Dados.Movimento, Itens As IEnumerable(Of Movimento_Item)) As IEnumerable(Of S9_Classe_Dados.View_Movimento_Prod_Serv)
        Return Itens.Select(Function(I) New S9_Classe_Dados.View_Movimento_Prod_Serv With {.Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = I.Linha_Banco_Dados.Ordem_Prod_Serv,
                                                                                          .Quantidade = I.Quantidade, .Estoque_Efetivado = I.Linha_Banco_Dados.Estoque_Efetivado}).ToList()
    End Function

    ''' <summary>Effected, the transfer's products leave the origin's stock; received, they enter the destination's.</summary>
    <Fact>
    Public Sub Transferencia_Efetivada_Sai_Da_Origem_E_Recebida_Entra_No_Destino()
        Dim Transferencia As New Transferencia_Sem_Banco
        Transferencia.Linha = New S9_Classe_Dados.Movimento With {.Ordem = 1, .Ordem_Filial = 1, .Entrada_Saida = "S"}
        Transferencia.Controlador_Saida_Transferencia.Linha = New S9_Classe_Dados.Movimento_Transferencias With {.Ordem_Filial_Para = 2}
        Dim Item As New Movimento_Item_Saida With {.Quantidade = 3D, .Preco_Unitario = 10D}
        Item.Linha_Banco_Dados.Ordem_Prod_Serv = 9
        Item.Linha_Banco_Dados.Codigo = "P9"
        Transferencia.Controlador_Itens.Lista_Adiciona_Linha(Item)

        ' The movement is written with its items effected; the transfer's own row needs the database.
        Assert.ThrowsAny(Of Exception)(Sub() Transferencia.Efetivar_Movimento())
        Assert.True(Transferencia.Linha.Efetivado_Estoque)

        Dim Entrada As New Classe_Movimento_Entrada_Tela_Entrada
        Entrada.Linha = New S9_Classe_Dados.Movimento With {.Ordem = 2, .Ordem_Filial = 2, .Entrada_Saida = "E"}
        Assert.Empty(Classe_Transferencia_Entre_Filiais_Receber_Transferencia.Lancar_Itens(Entrada, Transferencia.Controlador_Itens.Lista_Sem_Excluidos))
        Assert.True(Entrada.Linha.Efetivado_Estoque)

        Dim Itens = Transferencia.Gravados.Concat(Linhas_Estoque(Entrada.Linha, Entrada.Controlador_Itens.Lista_Sem_Excluidos)).AsQueryable()
        Dim Movimentos = {Transferencia.Linha, Entrada.Linha}.AsQueryable()
        Assert.Equal(-3D, Classe_ProdServ_Estoque.Saldo(Itens, Movimentos, 9, 1))
        Assert.Equal(3D, Classe_ProdServ_Estoque.Saldo(Itens, Movimentos, 9, 2))
    End Sub

    ''' <summary>
    ''' LOT1 x 4 and SER1 typed on the transfer's item lines, where its header takes them (it has no lot or serial panel), are the items',
    ''' shown by the products grid's "Série / Lote" column, as on the transfer read again.
    ''' </summary>
    <Fact>
    Public Sub Lote_E_Serie_Digitados_Na_Linha_Vao_Para_Os_Itens_Da_Transferencia()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Transferencia As New Classe_Saida_Tela_Transferencia(False)
                Transferencia.Linha = New S9_Classe_Dados.Movimento
                For Each Produto In {9, 8}
                    Transferencia.Controlador_Itens.Linha = New Movimento_Item_Saida With {.Quantidade = If(Produto = 9, 4D, 1D)}
                    Transferencia.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Prod_Serv = Produto
                    Transferencia.Controlador_Itens.Linha.Controlador_Movimento_Item_Lote.Linha.Lote = If(Produto = 9, "LOT1", "")
                    Transferencia.Controlador_Itens.Linha.Controlador_Movimento_Item_Serie.Linha.Serie = If(Produto = 8, "SER1", "")
                    Transferencia.Adiciona_Prod_Serv(False)
                Next
                Dim Lida As New Classe_Saida_Tela_Transferencia(False)
                Lida.Pesquisa_Linha(1, Usar_Ordem:=True).Wait()
                For Each Controlador In {Transferencia, Lida}
                    Assert.Equal({"LOT1", "SER1"}, Controlador.Controlador_Itens.Lista.Cast(Of Movimento_Item_Saida).Select(Function(I) I.Serie & I.Lote))
                Next
                Dim Itens = Transferencia.Controlador_Itens.Lista_Sem_Excluidos.Cast(Of Movimento_Item_Saida).ToList()
                Assert.Equal(21, Assert.Single(Itens(0).Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote).Ordem_Prod_Serv_Lote)
                Assert.Equal(11, Assert.Single(Itens(1).Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie).Ordem_Prod_Serv_Serie)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv_Lote", {New S9_Classe_Dados.Prod_Serv_Lote With {.Ordem = 21, .Ordem_Prod_Serv = 9, .Lote = "LOT1", .Quantidade = 10D}}},
                                                                  {"Prod_Serv_Serie", {New S9_Classe_Dados.Prod_Serv_Serie With {.Ordem = 11, .Ordem_Prod_Serv = 8, .Serie = "SER1", .Disponivel = True}}},
                                                                  {"View_Prod_Serv_Series", {New S9_Classe_Dados.View_Prod_Serv_Series With {.Ordem = 11, .Ordem_Prod_Serv = 8, .Ordem_Filial = 3, .Serie = "SER1"}}},
                                                                  {"Movimento", {New S9_Classe_Dados.Movimento With {.Ordem = 1, .Ordem_Filial = 3, .Entrada_Saida = "S"}}},
                                                                  {"View_Movimento_Prod_Serv", {New S9_Classe_Dados.View_Movimento_Prod_Serv With {.Ordem = 31, .Ordem_Movimento = 1, .Numero_Linha = 1},
                                                                                                New S9_Classe_Dados.View_Movimento_Prod_Serv With {.Ordem = 32, .Ordem_Movimento = 1, .Numero_Linha = 2}}},
                                                                  {"View_Movimento_Prod_Serv_Lote", {New S9_Classe_Dados.View_Movimento_Prod_Serv_Lote With {.Ordem = 41, .Ordem_Movimento_Prod_Serv = 31, .Lote = "LOT1"}}},
                                                                  {"View_Movimento_Prod_Serv_Serie", {New S9_Classe_Dados.View_Movimento_Prod_Serv_Serie With {.Ordem = 42, .Ordem_Movimento_Prod_Serv = 32, .Serie = "SER1"}}}})
    End Sub

    ''' <summary>After Novo the screen shows no destination, and branch 2 chosen again in the search becomes the next transfer's.</summary>
    <Fact>
    Public Sub Segunda_Transferencia_Na_Tela_Toma_A_Filial_Escolhida_De_Novo()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Transferencia As New Classe_Saida_Tela_Transferencia(False)
                Transferencia.Nova_Linha()
                Transferencia.Controlador_Saida_Transferencia.Detalhes_Filial_Para.Selecao_Concluida(2)
                Transferencia.Nova_Linha()
                Assert.Equal("", Transferencia.Controlador_Saida_Transferencia.Filial_Para_Nome)
                Transferencia.Controlador_Saida_Transferencia.Detalhes_Filial_Para.Selecao_Concluida(2)
                Assert.Equal(2, Transferencia.Controlador_Saida_Transferencia.Linha.Ordem_Filial_Para)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Filiais", {New S9_Classe_Dados.Filiais With {.Ordem = 2, .Codigo = "002", .Nome = "Filial Dois"}}}})
    End Sub

    ''' <summary>
    ''' A new transfer to branch 2, started (Iniciar writes it under the number its movement's sequence gives, which the
    ''' receiving's box looks up), takes its first product as the item header adds it.
    ''' </summary>
    <Fact>
    Public Sub Transferencia_Iniciada_Recebe_O_Primeiro_Produto()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Transferencia As New Classe_Saida_Tela_Transferencia(False)
                Transferencia.Nova_Linha()
                Transferencia.Controlador_Saida_Transferencia.Linha.Ordem_Filial_Para = 2
                Transferencia.Iniciar_Transferencia()
                Transferencia.Controlador_Itens.Linha.Quantidade = 2D
                Transferencia.Adiciona_Prod_Serv(True)
                Assert.Single(Transferencia.Controlador_Itens.Lista_Sem_Excluidos)
            End Sub)
        Assert.Equal(CStr(Servidor.Inserida("Movimento")("Sequencia")), CStr(Servidor.Inserida("Movimento_Transferencias")("Numero")))
    End Sub

    ''' <summary>
    ''' Each branch numbers its own transfers: "1" typed at branch 3 is looked up among the effected transfers to 3 not yet
    ''' received, as the receiving's search lists them, not among all.
    ''' </summary>
    <Fact>
    Public Sub Numero_Digitado_E_Procurado_Entre_As_Transferencias_Para_A_Filial()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Receber As New Classe_Transferencia_Entre_Filiais_Receber_Transferencia
                Receber.Detalhes_Transferencia.Valor_Chave = "1"
            End Sub)
        Dim Busca = Servidor.Comandos.FindIndex(Function(C) C.Contains("[Movimento_Transferencias]"))
        Assert.Matches("\[Ordem_Filial_Para\] = @p__linq__", Servidor.Comandos(Busca))
        Assert.Contains(3, Servidor.Valores(Busca).Values)
    End Sub

    ''' <summary>
    ''' Supplier 201 chosen in the box (as its search sets it), the transfer loaded (its movement's customer is 55) and
    ''' received, twice on one screen: each entry is written for 201, read by its key (the server answers any read of
    ''' Cli_For with 201's row).
    ''' </summary>
    <Fact>
    Public Sub Transferencia_Recebida_E_Do_Fornecedor_Escolhido()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Receber As New Classe_Transferencia_Entre_Filiais_Receber_Transferencia
                Receber.Detalhes_Transferencia.Desabilita_Buscas = True
                Receber.Detalhes_Transferencia.Valor_Salvar = 1
                Receber.Detalhe_Operacao_Entrada.Desabilita_Buscas = True
                Receber.Detalhe_Operacao_Entrada.Valor_Salvar = 4
                Receber.Controlador_Transferencia.Ordem_Cli_For = 201
                Receber.Controlador_Transferencia.Codigo_Cli_For = "201"
                For Vez = 1 To 2
                    Receber.Carregar_Transferencia_Confirmacao()
                    Receber.Receber_Transferencia(Nothing)
                Next
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Movimento", {New S9_Classe_Dados.Movimento With {.Ordem = 1, .Ordem_Cli_For = 55, .Ordem_Filial = 1, .Entrada_Saida = "S"}}},
                {"Movimento_Transferencias", {New S9_Classe_Dados.Movimento_Transferencias With {.Ordem_Movimento = 1, .Ordem_Filial_Para = 3,
                    .Situacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Transferencia.Efetivada))}}},
                {"Cli_For", {New S9_Classe_Dados.Cli_For With {.Ordem = 201, .Codigo = "201", .Nome = "Fornecedor Um"}}},
                {"Operacoes", {New S9_Classe_Dados.Operacoes With {.Ordem = 4, .Entrada_Saida = "E"}}}})
        Dim Entradas = Servidor.Valores.Where(Function(V, I) Servidor.Comandos(I).StartsWith("INSERT [dbo].[Movimento]("))
        Assert.Equal({201, 201}, Entradas.Select(Function(V) CInt(V("Ordem_Cli_For"))))
        Assert.Equal(2, Servidor.Valores.Where(Function(V, I) Servidor.Comandos(I).Contains("FROM [dbo].[Cli_For]") AndAlso V.Values.Contains(201)).Count())
    End Sub

End Class
