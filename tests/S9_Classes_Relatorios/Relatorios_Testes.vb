Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Relatorios_Testes

    Private Shared Function Conta(Nivel1 As String, Nivel2 As String, Codigo As String) As Plano_Contas3
        Return New Plano_Contas3 With {.Codigo_Plano_Contas1 = Nivel1, .Nome_Plano_Contas1 = "N" & Nivel1,
                                       .Codigo_Plano_Contas2 = Nivel2, .Nome_Plano_Contas2 = "N" & Nivel2, .Codigo = Codigo}
    End Function

    <Fact>
    Public Sub Plano_De_Contas_Agrupa_Pelos_Dois_Primeiros_Niveis_Na_Ordem_Em_Que_Aparecem()
        Dim Grupos = New Classe_Plano_Contas_Relatorio().Modelo().Agrupar(
            {Conta("1", "01", "001"), Conta("1", "01", "002"), Conta("1", "02", "001"), Conta("2", "01", "001")})

        Assert.Equal({"1 - N1 - 01 - N01", "1 - N1 - 02 - N02", "2 - N2 - 01 - N01"}, Grupos.Select(Function(G) CStr(G.Chave)))
        Assert.Equal({2, 1, 1}, Grupos.Select(Function(G) G.Linhas.Count))
    End Sub

    <Fact>
    Public Sub Conta_Nova_Do_Nivel3_E_Gravada_Com_Os_Niveis_1_E_2_Pelos_Quais_O_Plano_Agrupa()
        Dim Linhas = New Dictionary(Of String, IEnumerable) From {
            {"Plano_Contas2", {New Plano_Contas2 With {.Ordem = 4, .Codigo = "2", .Nome = "Despesas Fixas", .Ordem_Plano_Contas1 = 2}}},
            {"View_Plano_Contas2", {New View_Plano_Contas2 With {.Ordem = 4, .Codigo = "2", .Nome = "Despesas Fixas"}}},
            {"Plano_Contas1", {New Plano_Contas1 With {.Ordem = 2, .Codigo = "2", .Nome = "Despesas", .Rec_Desp = "D"}}}}
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Contas As New Classe_Plano_Contas3
                                                                Contas.Nova_Linha()
                                                                Contas.Linha.Codigo = "299"
                                                                Contas.Linha.Nome = "Aluguel"
                                                                Contas.Detalhe_Plano_Contas2.Valor_Salvar = 4
                                                                Contas.Gravar_Linha()
                                                            End Sub, Linhas)
        Dim Gravada = Servidor.Inserida("Plano_Contas3")
        Assert.Equal({"2", "Despesas", "2", "Despesas Fixas", "D"},
                     {"Codigo_Plano_Contas1", "Nome_Plano_Contas1", "Codigo_Plano_Contas2", "Nome_Plano_Contas2", "Rec_Desp"}.Select(Function(C) Gravada(C)))

        ' The level 2 code typed in its box on the basic register (the row's Codigo_Plano_Contas2) is the account written.
        Gravada = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                           Dim Contas As New Classe_Plano_Contas3
                                                           Contas.Nova_Linha()
                                                           Contas.Linha.Codigo = "300"
                                                           Contas.Linha.Nome = "Telefone"
                                                           Contas.Linha.Codigo_Plano_Contas2 = "2"
                                                           Contas.Gravar_Linha()
                                                       End Sub, Linhas).Inserida("Plano_Contas3")
        Assert.Equal({4, "Despesas Fixas", "D"}, {"Ordem_Plano_Contas2", "Nome_Plano_Contas2", "Rec_Desp"}.Select(Function(C) Gravada(C)))
    End Sub

    Private Class Linha_Valor
        Public Property Grupo As String
        Public Property Valor As Decimal?
    End Class

    <Fact>
    Public Sub Colunas_Somadas_Tem_Subtotal_Por_Grupo_E_Total_Geral_Sem_Contar_Valores_Vazios()
        Dim Modelo As New Modelo_Relatorio("Teste") With {.Campo_Grupo = "Grupo"}
        Modelo.Coluna("Grupo", "Grupo").Coluna("Valor", "Valor", "N2", True)
        Dim Linhas = {New Linha_Valor With {.Grupo = "A", .Valor = 10.5D}, New Linha_Valor With {.Grupo = "B", .Valor = 2D},
                      New Linha_Valor With {.Grupo = "A", .Valor = Nothing}, New Linha_Valor With {.Grupo = "A", .Valor = 1.25D}}

        Dim Grupos = Modelo.Agrupar(Linhas)

        Assert.Equal(11.75D, Grupos(0).Totais("Valor"))
        Assert.Equal(2D, Grupos(1).Totais("Valor"))
        Assert.Equal(13.75D, Modelo.Totais(Linhas)("Valor"))
        Assert.Equal("13,75", Modelo_Relatorio.Formatar(Modelo.Totais(Linhas)("Valor"), "N2"))
    End Sub

    <Fact>
    Public Sub Resumo_Geral_Soma_As_Vendas_De_Cada_Dia_Em_Ordem_De_Data()
        Dim Vendas = {New Movimento With {.Data = #2026-03-02 15:00#, .Preco_Total_Prod = 100D, .Desconto_Total_Geral = 5D, .Preco_Final_Somado = 95D},
                      New Movimento With {.Data = #2026-03-01 09:00#, .Preco_Total_Serv = 40D, .Acrescimo_Total_Serv = 2D, .Preco_Final_Somado = 42D},
                      New Movimento With {.Data = #2026-03-02 08:00#, .Preco_Total_Prod = 10D, .Desconto_Total_Prod = 1D, .Preco_Final_Somado = 9D}}

        Dim Dias = Classe_Resumo_Geral_Relatorio.Resumir(Vendas)

        Assert.Equal({#2026-03-01#, #2026-03-02#}, Dias.Select(Function(D) D.Data))
        Assert.Equal({1, 2}, Dias.Select(Function(D) D.Quantidade))
        Assert.Equal({0D, 110D}, Dias.Select(Function(D) D.Produtos))
        Assert.Equal({0D, 6D}, Dias.Select(Function(D) D.Descontos))
        Assert.Equal({2D, 0D}, Dias.Select(Function(D) D.Acrescimos))
        Assert.Equal({42D, 104D}, Dias.Select(Function(D) D.Total))
    End Sub

    <Fact>
    Public Sub Resumo_Geral_Exige_As_Datas_E_Recusa_Data_Final_Anterior_A_Inicial()
        Dim Resumo As New Classe_Resumo_Geral_Relatorio With {.Data_Inicial = Nothing}
        Assert.Equal("Data Inicial", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Resumo.Valida_Preenchimento()).Nome_Campo)

        Resumo.Data_Inicial = #2026-03-10#
        Resumo.Data_Final = #2026-03-09#
        Assert.Equal("Data Final", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Resumo.Valida_Preenchimento()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Vendas_Varias_Filiais_Poe_Cada_Filial_Na_Sua_Coluna_E_Deixa_Servicos_E_Itens_Excluidos_De_Fora()
        Dim Relatorio As New Classe_Vendas_Varias_Filiais_Relatorio
        Dim Vendas = {New Movimento With {.Ordem = 1, .Ordem_Filial = 20}, New Movimento With {.Ordem = 2, .Ordem_Filial = 10}}
        Dim Itens = {New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Codigo = "B", .Nome = "Bota", .Quantidade = 2D},
                     New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Codigo = "B", .Nome = "Bota", .Quantidade = 1D},
                     New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Codigo = "A", .Nome = "Anel", .Quantidade = 5D},
                     New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Codigo = "A", .Nome = "Anel", .Quantidade = 7D, .Linha_Excluida = True},
                     New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Codigo = "M", .Nome = "Montagem", .Quantidade = 1D, .Tipo = "V"}}

        Dim Linhas = Relatorio.Montar_Linhas(Vendas, Itens, {10, 20})

        Assert.Equal({"Anel", "Bota"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({5D, 0D, 5D}, {Linhas(0).Filial_1, Linhas(0).Filial_2, Linhas(0).Total})
        Assert.Equal({1D, 2D, 3D}, {Linhas(1).Filial_1, Linhas(1).Filial_2, Linhas(1).Total})
    End Sub

    <Fact>
    Public Sub Vendas_Varias_Filiais_Nao_Repete_Filial_Nem_Passa_De_Nove()
        Dim Relatorio As New Classe_Vendas_Varias_Filiais_Relatorio
        For i = 1 To 9
            Assert.Equal("", Relatorio.Adiciona_Filial(CStr(i), "F" & i, i))
        Next
        Assert.NotEqual("", Relatorio.Adiciona_Filial("1", "F1", 1))
        Assert.NotEqual("", Relatorio.Adiciona_Filial("10", "F10", 10))
        Assert.Equal(9, Relatorio.Lista_Filiais.Count)
    End Sub

    <Fact>
    Public Sub Campos_Com_DataField_Saem_Do_Cabecalho_E_Sao_Impressos_Em_Cada_Linha()
        Dim Carta As New Relatorio_Carta_Correcao
        Carta.empresa1.Text = "Loja"

        Assert.Contains(Carta.empresa1, Carta.Campos_Cabecalho())
        Assert.DoesNotContain(Carta.Correcao, Carta.Campos_Cabecalho())
        Assert.Contains(Carta.Correcao, Carta.Campos_Detalhe())
        Assert.DoesNotContain(Carta.Hora, Carta.Campos_Detalhe())
    End Sub

    <Fact>
    Public Sub Vendas_Por_Cliente_Ordena_Do_Maior_Total_Com_Percentual_E_Acumulado()
        Dim Clientes As New Dictionary(Of Integer, Cli_For) From {
            {1, New Cli_For With {.Ordem = 1, .Codigo = "1", .Nome = "Ana"}}, {2, New Cli_For With {.Ordem = 2, .Codigo = "2", .Nome = "Bia"}}}
        Dim Vendas = {New Movimento With {.Ordem_Cli_For = 1, .Preco_Final_Somado = 25D}, New Movimento With {.Ordem_Cli_For = 2, .Preco_Final_Somado = 50D},
                      New Movimento With {.Ordem_Cli_For = 1, .Preco_Final_Somado = 25D}, New Movimento With {.Ordem_Cli_For = 2, .Preco_Final_Somado = 100D}}

        Dim Linhas = Classe_Vendas_Por_Cliente_Relatorio.Totalizar_Por_Cliente(Vendas, Clientes)

        Assert.Equal({"Bia", "Ana"}, Linhas.Select(Function(L) L.Nome))
        Assert.Equal({2, 2}, Linhas.Select(Function(L) L.Quantidade))
        Assert.Equal({150D, 50D}, Linhas.Select(Function(L) L.Total))
        Assert.Equal({75D, 25D}, Linhas.Select(Function(L) L.Percentual))
        Assert.Equal({75D, 100D}, Linhas.Select(Function(L) L.Percentual_Acumulado))
    End Sub

    <Fact>
    Public Sub Curva_ABC_Poe_Cada_Cliente_Na_Classe_Onde_Comeca_A_Sua_Parte()
        Dim Curva As New Classe_Vendas_Por_Cliente_ABC_Relatorio With {.Percentual_A = 80, .Percentual_B = 15}
        Dim Linhas = {70D, 85D, 94D, 96D, 100D}.Select(Function(P) New Linha_Vendas_Cliente With {.Percentual_Acumulado = P}).ToList()

        Curva.Classificar(Linhas)

        Assert.Equal({"A", "A", "B", "B", "C"}, Linhas.Select(Function(L) L.Curva))
    End Sub

    <Fact>
    Public Sub Vendas_Diarias_Varias_Filiais_Soma_Cada_Dia_Na_Coluna_Da_Filial()
        Dim Vendas = {New Movimento With {.Data = #2026-03-02 10:00#, .Ordem_Filial = 7, .Preco_Final_Somado = 10D},
                      New Movimento With {.Data = #2026-03-01 11:00#, .Ordem_Filial = 5, .Preco_Final_Somado = 4D},
                      New Movimento With {.Data = #2026-03-02 18:00#, .Ordem_Filial = 7, .Preco_Final_Somado = 6D},
                      New Movimento With {.Data = #2026-03-02 09:00#, .Ordem_Filial = 9, .Preco_Final_Somado = 100D}}

        Dim Dias = Classe_Vendas_Diarias_Varias_Filiais_Relatorio.Montar_Dias(Vendas, {5, 7})

        Assert.Equal({#2026-03-01#, #2026-03-02#}, Dias.Select(Function(D) D.Data))
        Assert.Equal({4D, 0D, 4D}, {Dias(0).Filial_1, Dias(0).Filial_2, Dias(0).Total})
        Assert.Equal({0D, 16D, 16D}, {Dias(1).Filial_1, Dias(1).Filial_2, Dias(1).Total})
    End Sub

    <Fact>
    Public Sub Vendas_Por_Area_Separa_Os_Clientes_Por_Cidade_E_Filtra_A_Cidade_Escolhida()
        Dim Clientes As New Dictionary(Of Integer, Cli_For) From {
            {1, New Cli_For With {.Ordem = 1, .Nome = "Ana", .Cidade = "Santos"}}, {2, New Cli_For With {.Ordem = 2, .Nome = "Bia", .Cidade = "Campinas"}},
            {3, New Cli_For With {.Ordem = 3, .Nome = "Caio", .Cidade = "Santos"}}}
        Dim Vendas = {New Movimento With {.Ordem_Cli_For = 1, .Preco_Final_Somado = 5D}, New Movimento With {.Ordem_Cli_For = 2, .Preco_Final_Somado = 50D},
                      New Movimento With {.Ordem_Cli_For = 3, .Preco_Final_Somado = 20D}}
        Dim Area As New Classe_Vendas_Por_Area_Relatorio

        Assert.Equal({"Campinas", "Santos", "Santos"}, Area.Por_Area(Vendas, Clientes).Select(Function(L) L.Cidade))
        Assert.Equal({"Bia", "Caio", "Ana"}, Area.Por_Area(Vendas, Clientes).Select(Function(L) L.Nome))

        Area.Cidade = "santos"
        Assert.Equal({"Caio", "Ana"}, Area.Por_Area(Vendas, Clientes).Select(Function(L) L.Nome))
    End Sub

    <Fact>
    Public Sub Vendas_Com_Desconto_Somam_Os_Descontos_Dos_Itens_E_Da_Venda_E_Deixam_De_Fora_As_Sem_Desconto()
        Dim Vendas = {New Movimento With {.Sequencia = 1, .Ordem_Vendedor1 = 3, .Preco_Total_Sem_Desconto_Somado = 200D, .Desconto_Valor_Somado = 10D, .Desconto_Total_Geral = 10D, .Preco_Final_Somado = 180D},
                      New Movimento With {.Sequencia = 2, .Preco_Total_Sem_Desconto_Somado = 50D, .Preco_Final_Somado = 50D}}

        Dim Linhas = Classe_Vendas_Desconto_Relatorio.Com_Desconto(Vendas, New Dictionary(Of Integer, String) From {{3, "3 - Rui"}})

        Assert.Equal(1, Linhas.Count)
        Assert.Equal({20D, 10D}, {Linhas(0).Desconto, Linhas(0).Percentual})
        Assert.Equal("3 - Rui", Linhas(0).Vendedor)
    End Sub

    ''' <summary>
    ''' Quotes are exits of the kind Orcamento, no sales: the profitability, discount and CFOP reports of sales read the
    ''' exits less those of that kind.
    ''' </summary>
    <Fact>
    Public Sub Relatorios_De_Vendas_Deixam_Os_Orcamentos_De_Fora()
        Dim Orcamento = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Orcamento))
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Lucratividade As New Classe_Lucratividade_Venda_Relatorio With {.Ordem_Tabela = 1}
                Dim CFOP As New Classe_Movimentos_CFOP_Relatorio(S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Saida)
                For Each Filial In {Lucratividade.Detalhe_Filial, CFOP.Detalhe_Filial}
                    Filial.Desabilita_Buscas = True
                    Filial.Valor_Salvar = 3
                Next
                Lucratividade.Pesquisar()
                Call New Classe_Vendas_Desconto_Relatorio().Pesquisar_Vendas_Desconto()
                CFOP.Pesquisar_Movimentos()
            End Sub)
        Dim Leituras = Servidor.Valores.Where(Function(V, I) Servidor.Comandos(I).Contains("[dbo].[Movimento] AS")).ToList()
        Assert.Equal(3, Leituras.Count)
        Assert.All(Leituras, Sub(V) Assert.Contains(Orcamento, V.Values))
    End Sub

End Class
