Imports System.Collections.ObjectModel
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Hub_ProdServ_Testes

    Private Shared Function Assistente(Tipo_Calculo As String, Lucro As Decimal, Sobre_Custo As Boolean) As Prod_Serv_Assis_Custo
        Return New Prod_Serv_Assis_Custo With {.Compra_Preco_Lista = 100, .Compra_Desconto_Percentual = 10, .Compra_IPI_Percentual = 10, .Compra_Frete_Percentual = 5,
                                               .Compra_ICMS_Normal_Percentual = 12, .Venda_ICMS_Percentual = 18, .Lucro_Percentual = Lucro, .Lucro_Sobre_Custo = Sobre_Custo,
                                               .Tipo_Calculo = Tipo_Calculo}
    End Function

    <Fact>
    Public Sub Assistente_De_Custo_Calcula_Custo_E_Preco_De_Venda()
        ' Cost: 90 after the discount, + 9 IPI + 4.5 freight - 10.8 ICMS credit; price over the divisor 1 - (18 + 22) %.
        Dim Sobre_Preco = Assistente("", 22, False)
        Classe_Prod_Serv_Assistente_Custo.Calcular_Linha(Sobre_Preco)
        Assert.Equal(92.7D, Sobre_Preco.Compra_Preco_Total)
        Assert.Equal(154.5D, Sobre_Preco.Venda_Preco_Calculado)
        Assert.Equal(27.81D, Sobre_Preco.Venda_ICMS_Valor)
        Assert.Equal(33.99D, Sobre_Preco.Venda_Lucro_Valor)

        ' The profit over the cost: the cost plus 20 % over the divisor of the ICMS alone.
        Dim Sobre_Custo = Assistente("", 20, True)
        Classe_Prod_Serv_Assistente_Custo.Calcular_Linha(Sobre_Custo)
        Assert.Equal(135.66D, Sobre_Custo.Venda_Preco_Calculado)

        ' ICMS ST from the MVA and rate: (90 + 9 + 4.5) x 1.4 x 18 % less the ICMS credit.
        Dim Com_ST = Assistente("", 22, False)
        Com_ST.Compra_Margem_MVA_ST = 40
        Com_ST.Compra_Aliquota_ICMS_ST = 18
        Classe_Prod_Serv_Assistente_Custo.Calcular_Linha(Com_ST)
        Assert.Equal(15.28D, Com_ST.Compra_ICMS_Subst_Valor)
        Assert.Equal(107.98D, Com_ST.Compra_Preco_Total)
    End Sub

    <Fact>
    Public Sub Assistente_De_Custo_Sobre_O_Preco_De_Venda_Calcula_O_Lucro()
        Dim Linha = Assistente(CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Prod_Serv_Assis_Custo_Tipo_Calculo.CALCULAR_SOBRE_PRECO_VENDA)), 0, False)
        Linha.Venda_Preco_Calculado = 200
        Classe_Prod_Serv_Assistente_Custo.Calcular_Linha(Linha)
        Assert.Equal(200D, Linha.Venda_Preco_Calculado)
        Assert.Equal(71.3D, Linha.Venda_Lucro_Valor)
        Assert.Equal(35.65D, Linha.Lucro_Percentual)
    End Sub

    <Fact>
    Public Sub Calculo_Sebrae_Divide_O_Custo_Pelo_Divisor_Do_Markup()
        Dim Calculo As New Classe_Calculo_Sebrae With {.Custo = 60, .Percentual_Despesas_Variaveis = 20, .Percentual_Despesas_Fixas = 10, .Percentual_Lucro = 10}
        Assert.Equal(100D, Calculo.Preco_Venda)
        Calculo.Percentual_Lucro = 70
        Assert.Equal(0D, Calculo.Preco_Venda)
    End Sub

    <Fact>
    Public Sub Digita_Grade_Lista_Os_Tamanhos_Da_Cor_E_Soma_As_Quantidades()
        Dim Grades = {New View_Prod_Serv_Grade With {.Ordem_Cor = 1, .Ordem_Tamanho = 1, .Codigo_Tamanho = "P", .Codigo = "10P1"},
                      New View_Prod_Serv_Grade With {.Ordem_Cor = 1, .Ordem_Tamanho = 2, .Codigo_Tamanho = "M", .Codigo = "10M1"},
                      New View_Prod_Serv_Grade With {.Ordem_Cor = 2, .Ordem_Tamanho = 3, .Codigo_Tamanho = "G", .Codigo = "10G2"}}
        Dim Tamanhos = Classe_Digita_Grade.Montar_Combinacao(Grades, 1)
        Assert.Equal({"G", "M", "P"}, Tamanhos.Select(Function(T) T.Codigo_Tamanho).ToArray())
        Assert.Equal({False, True, True}, Tamanhos.Select(Function(T) T.Existe).ToArray())
        Assert.Equal("10M1", Tamanhos(1).Codigo)
        Assert.Empty(Classe_Digita_Grade.Montar_Combinacao(Grades, 3))

        Dim Itens As New List(Of View_Movimento_Prod_Serv)
        Dim Produto As New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = 10, .Codigo = "10", .Nome = "Camisa"}
        Tamanhos(1).Quantidade = 2
        Classe_Digita_Grade.Adicionar_Item(Itens, Produto, 1, "1", "Azul", Tamanhos(1), 15D, 18D)
        Classe_Digita_Grade.Adicionar_Item(Itens, Produto, 1, "1", "Azul", Tamanhos(1), 15D, 18D)
        Assert.Single(Itens)
        Assert.Equal(4D, Itens(0).Quantidade)
        Assert.Equal(60D, Itens(0).Preco_Total)
        Assert.Equal("10M1", Itens(0).Codigo_Completo)
    End Sub

    <Fact>
    Public Sub Edicoes_Tem_Codigo_Nome_E_Codigo_Sem_Repeticao()
        Assert.Equal("08", Classe_ProdServ_Edicoes.Proximo_Codigo({"01", "02", "07"}))
        Assert.Equal("01", Classe_ProdServ_Edicoes.Proximo_Codigo(New String() {}))
        Dim Outras = {New View_Prod_Serv_Edicao With {.Codigo = "01", .Nome = "Janeiro"}}
        Classe_ProdServ_Edicoes.Validar(New View_Prod_Serv_Edicao With {.Codigo = "02", .Nome = "Fevereiro"}, Outras)
        Assert.Equal("Código", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Edicoes.Validar(New View_Prod_Serv_Edicao With {.Codigo = " ", .Nome = "X"}, Outras)).Nome_Campo)
        Assert.Equal("Nome", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Edicoes.Validar(New View_Prod_Serv_Edicao With {.Codigo = "03", .Nome = ""}, Outras)).Nome_Campo)
        Assert.Equal("Edição", Assert.Throws(Of Valor_Ja_Esta_na_Lista)(Sub() Classe_ProdServ_Edicoes.Validar(New View_Prod_Serv_Edicao With {.Codigo = "01 ", .Nome = "Outra"}, Outras)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Natureza_Da_Receita_Lista_Os_CSTs_Sem_Contribuicao()
        Dim Itens As New ObservableCollection(Of Prod_Serv_Nat_Rec) From {New Prod_Serv_Nat_Rec With {.CST = "06", .Codigo_Natureza_Receita = "101"}}
        Classe_ProdServ_Nat_Rec.Completar_CSTs(Itens, 7)
        Assert.Equal({"04", "05", "06", "07", "08", "09"}, Itens.Select(Function(N) N.CST).OrderBy(Function(C) C).ToArray())
        Assert.Equal("101", Itens.First(Function(N) N.CST = "06").Codigo_Natureza_Receita)
        Assert.All(Itens.Where(Function(N) N.CST <> "06"), Sub(N) Assert.Equal(7, N.Ordem_Prod_Serv))
    End Sub

    <Fact>
    Public Sub Filtro_Por_Classificacao_Deixa_O_Proprio_Produto_De_Fora()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Ordem_Classe = 5}, New Prod_Serv With {.Ordem = 2, .Ordem_Classe = 5, .Ordem_Grupo = 3},
                        New Prod_Serv With {.Ordem = 3, .Ordem_Classe = 6}}.AsQueryable()
        Assert.Equal({2}, Classe_Base_Filtro_Prod_Serv(Of Prod_Serv_Nat_Rec).Produtos_Da_Classificacao(Produtos, {5, 0, 0, 0, 0, 0, 0, 0}, 1).Select(Function(P) P.Ordem).ToArray())
        Assert.Equal({1, 2, 3}, Classe_Base_Filtro_Prod_Serv(Of Prod_Serv_Nat_Rec).Produtos_Da_Classificacao(Produtos, {0, 0, 0, 0, 0, 0, 0, 0}, 0).Select(Function(P) P.Ordem).ToArray())
    End Sub

    <Fact>
    Public Sub Contagem_Lista_Os_Produtos_Do_Seu_Tipo_Que_Controlam_Estoque()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Tipo = "G", .Controla_Estoque = 1}, New Prod_Serv With {.Ordem = 2, .Tipo = "G", .Controla_Estoque = 0},
                        New Prod_Serv With {.Ordem = 3, .Tipo = "", .Controla_Estoque = 1}, New Prod_Serv With {.Ordem = 4, .Tipo = "V", .Controla_Estoque = 1},
                        New Prod_Serv With {.Ordem = 5, .Tipo = "", .Controla_Estoque = 1}}.AsQueryable()
        Dim Fornecedores = {New Prod_Serv_Fornecedores With {.Ordem_Prod_Serv = 5, .Ordem_Cli_For = 9}}.AsQueryable()
        ' The data panel's "Normal" is the kind the count's keyboard and file reader take as normal.
        Dim Normal = XElement.Parse(Campos_Ligados_Testes.Fonte("UC_Contagem_Dados.xaml")).Descendants().Single(Function(E) E.Name.LocalName = "ComboBoxItem" AndAlso E.Value = "Normal").Attribute("Tag").Value
        Assert.Equal(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Normal, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Tipos_Prod_Serv)(Normal))
        Assert.Equal({1}, Classe_Contagem_Estoque.Produtos_Da_Contagem(Produtos, Fornecedores, New Contagem_Estoque With {.Tipo_Produtos = "G"}).Select(Function(P) P.Ordem).ToArray())
        Assert.Equal({3, 5}, Classe_Contagem_Estoque.Produtos_Da_Contagem(Produtos, Fornecedores, New Contagem_Estoque With {.Tipo_Produtos = Normal}).Select(Function(P) P.Ordem).ToArray())
        Assert.Equal({5}, Classe_Contagem_Estoque.Produtos_Da_Contagem(Produtos, Fornecedores, New Contagem_Estoque With {.Tipo_Produtos = Normal, .Ordem_Fornecedor = 9}).Select(Function(P) P.Ordem).ToArray())
    End Sub

    ''' <summary>
    ''' A count started with the data panel's boxes (their bindings) is of the kind chosen (Lote) and lists its products as
    ''' the filters say: inactive ones only with Incluir Inativos, only internal use ones with Incluir Somente Uso Interno,
    ''' none at stock 0 with Não Incluir Estoque Zero.
    ''' </summary>
    <Fact>
    Public Sub Contagem_Grava_O_Tipo_E_Lista_Os_Produtos_Pelos_Filtros_Marcados()
        Dim Produtos = {New Prod_Serv With {.Ordem = 1, .Tipo = "L"}, New Prod_Serv With {.Ordem = 2, .Tipo = "L", .Inativo = True},
                        New Prod_Serv With {.Ordem = 3, .Tipo = "L", .Uso_Interno = True}}
        Dim Servidor As Sem_Servidor = Nothing
        Dim Listados = Function(Filtro As String) As Integer()
                           Servidor = Consultas_Traduzidas_Testes.Servidor(
                               Sub()
                                   Dim Contagem As New Classe_Contagem_Estoque
                                   Contagem.Nova_Linha()
                                   Contagem.Linha.Descricao = "Lotes"
                                   Campos_Ligados_Testes.Escrever(Contagem, Campos_Ligados_Testes.Caminho("UC_Contagem_Dados", "Tipo_Produtos", "SelectedValue"), "L")
                                   If Filtro <> "" Then Campos_Ligados_Testes.Escrever(Contagem, Campos_Ligados_Testes.Caminho("UC_Contagem_Dados", Filtro, "IsChecked"), True)
                                   Contagem.Gravar().Wait()
                               End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv", Produtos}})
                           Return Enumerable.Range(0, Servidor.Comandos.Count).Where(Function(I) Servidor.Comandos(I).StartsWith("INSERT [dbo].[Contagem_Estoque_Itens](")).
                               Select(Function(I) CInt(Servidor.Valores(I)("Ordem_Prod_Serv"))).ToArray()
                       End Function
        Assert.Equal({1, 3}, Listados(""))
        Assert.Equal("L", CStr(Servidor.Inserida("Contagem_Estoque")("Tipo_Produtos")))
        Assert.Equal({1, 2, 3}, Listados("Incluir_Inativos"))
        Assert.Equal({3}, Listados("Incluir_Somente_Uso_Interno"))
        Assert.Empty(Listados("Nao_Incluir_Estoque_Zero"))
    End Sub

    <Fact>
    Public Sub Acerto_Da_Contagem_Corrige_So_Os_Itens_Digitados_Com_Diferenca()
        Dim Itens = {New Contagem_Estoque_Itens With {.Ordem = 1, .Qtde_Existente = 5, .Qtde_Digitada = 5},
                     New Contagem_Estoque_Itens With {.Ordem = 2, .Qtde_Existente = 5, .Qtde_Digitada = 3},
                     New Contagem_Estoque_Itens With {.Ordem = 3, .Qtde_Existente = 5, .Qtde_Digitada = Nothing},
                     New Contagem_Estoque_Itens With {.Ordem = 4, .Qtde_Existente = 5, .Qtde_Digitada = 8, .Corrigir = False},
                     New Contagem_Estoque_Itens With {.Ordem = 5, .Qtde_Existente = 0, .Qtde_Digitada = 2}}
        Assert.Equal({2, 5}, Classe_Contagem_Estoque.Itens_A_Acertar(Itens).Select(Function(I) I.Ordem).ToArray())
    End Sub

    ''' <summary>
    ''' LOT1 with 10 in lot L-77, counted 7 in L-77, and SER1 with S-1 and S-2 in stock, counted S-1 (as many as it had when
    ''' the count started, S-2 came in since): the adjustment's exit takes 3 of L-77 and the serial number S-2 (no longer
    ''' available), so the lots and serial numbers in stock follow the product's stock; the exit takes the branch's next
    ''' number (the branch has none yet: 1), which its search row shows.
    ''' </summary>
    <Fact>
    Public Sub Acerto_Da_Contagem_Move_Os_Lotes_E_As_Series_Contados()
        Dim Iniciada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Contagem.Iniciada))
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Contagem As New Classe_Contagem_Estoque
                Contagem.Acha1(Function(C) C.Ordem = 5)
                Contagem.Acertar_Estoque().Wait()
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Contagem_Estoque", {New Contagem_Estoque With {.Ordem = 5, .Ordem_Filial = 3, .Situacao = Iniciada}}},
                {"Contagem_Estoque_Itens", {New Contagem_Estoque_Itens With {.Ordem = 11, .Ordem_Prod_Serv = 1, .Qtde_Existente = 10, .Qtde_Digitada = 7},
                                            New Contagem_Estoque_Itens With {.Ordem = 12, .Ordem_Prod_Serv = 2, .Qtde_Existente = 1, .Qtde_Digitada = 1}}},
                {"Prod_Serv", {New Prod_Serv With {.Ordem = 1, .Tipo = "L"}, New Prod_Serv With {.Ordem = 2, .Tipo = "S"}}},
                {"Contagem_Estoque_Itens_Lotes", {New Contagem_Estoque_Itens_Lotes With {.Ordem_Contagem_Estoque_Item = 11, .Lote = "L-77", .Quantidade = 7}}},
                {"View_Prod_Serv_Lotes", {New View_Prod_Serv_Lotes With {.Ordem = 40, .Ordem_Prod_Serv = 1, .Ordem_Filial = 3, .Lote = "L-77", .Quantidade = 10}}},
                {"Prod_Serv_Lote", {New Prod_Serv_Lote With {.Ordem = 40, .Ordem_Prod_Serv = 1, .Lote = "L-77"}}},
                {"Contagem_Estoque_Itens_Series", {New Contagem_Estoque_Itens_Series With {.Ordem_Contagem_Estoque_Item = 12, .Serie = "S-1"}}},
                {"View_Prod_Serv_Series", {New View_Prod_Serv_Series With {.Ordem = 50, .Ordem_Prod_Serv = 2, .Ordem_Filial = 3, .Serie = "S-1"},
                                           New View_Prod_Serv_Series With {.Ordem = 51, .Ordem_Prod_Serv = 2, .Ordem_Filial = 3, .Serie = "S-2"}}},
                {"Prod_Serv_Serie", {New Prod_Serv_Serie With {.Ordem = 51, .Ordem_Prod_Serv = 2, .Serie = "S-2", .Disponivel = True}}}})
        Assert.Equal("S", CStr(Servidor.Inserida("Movimento")("Entrada_Saida")))
        Assert.Equal(New Object() {1, "1"}, {Servidor.Inserida("Movimento")("Sequencia"), Servidor.Inserida("View_Movimento_Pesquisa")("Numero")})
        Dim Lote = Servidor.Inserida("View_Movimento_Prod_Serv_Lote"), Serie = Servidor.Inserida("View_Movimento_Prod_Serv_Serie")
        Assert.Equal(New Object() {40, 3D, 3D}, {Lote("Ordem_Prod_Serv_Lote"), Lote("Quantidade_Itens"), Lote("Estoque_Efetivado")})
        Assert.Equal(New Object() {51, 1D}, {Serie("Ordem_Prod_Serv_Serie"), Serie("Estoque_Efetivado")})
        Assert.Equal(False, Servidor.Atualizada("Prod_Serv_Serie")("@0"))
    End Sub

    <Fact>
    Public Sub Arquivo_Do_Coletor_Tem_Codigo_E_Quantidade_Por_Linha()
        Dim Lidas = Classe_Contagem_Estoque_Produtos.Ler_Coletor({"123;2", "456", "", "789" & vbTab & "1.5", "abc;x"})
        Assert.Equal({"123", "456", "789", "abc"}, Lidas.Select(Function(L) L.Key).ToArray())
        Assert.Equal({2D, 1D, 1.5D, 1D}, Lidas.Select(Function(L) L.Value).ToArray())
    End Sub

    ''' <summary>
    ''' Code 999, of no product, typed on the count's keyboard: the lookup leaves an empty product, and the count of its
    ''' quantity (the call the screen guards) refuses it on the code box (Produto) with its message (the list of codes
    ''' refused, which needs WPF's dispatcher, left out).
    ''' </summary>
    <Fact>
    Public Sub Codigo_Sem_Produto_Na_Contagem_E_Recusado_No_Campo_Do_Codigo()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Contagem As New Classe_Contagem_Estoque_Produtos(4) With {.Parar_Erro = True}
                Contagem.Acha_Produto("999")
                Assert.Equal(0, Contagem.Produto_Atual.Ordem)
                Dim Recusa = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Contagem.Carrega_Qtde_Teclado())
                Assert.Equal({"Produto", "Produto não encontrado: 999."}, {Recusa.Nome_Campo, Recusa.Message})
            End Sub)
    End Sub

End Class
