Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class ProdServ_Abas_Testes

    <Fact>
    Public Sub Promocao_exige_filial_tabela_periodo_em_ordem_e_preco()
        Dim Promocao As New Prod_Serv_Promocao With {.Ordem_Filial = 1, .Ordem_Tabela_Preco = 2, .Data_Inicial = New Date(2026, 3, 10), .Data_Final = New Date(2026, 3, 1), .Preco = 9.9D}
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Promocional.Validar(Promocao)).Nome_Campo)

        Promocao.Data_Final = New Date(2026, 3, 20)
        Promocao.Ordem_Tabela_Preco = 0
        Assert.Equal("Tabela de Preços", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Promocional.Validar(Promocao)).Nome_Campo)

        Promocao.Ordem_Tabela_Preco = 2
        Classe_ProdServ_Promocional.Validar(Promocao)
    End Sub

    <Fact>
    Public Sub Fracionamento_exige_outro_produto_e_quantidade()
        Dim Fracionamento As New Prod_Serv_Fracionamento With {.Ordem_Prod_Serv = 5, .Ordem_Prod_Serv_Fracionado = 5, .Quantidade = 12}
        Assert.Equal("Produto Fracionado", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Fracionamento.Validar(Fracionamento)).Nome_Campo)

        Fracionamento.Ordem_Prod_Serv_Fracionado = 6
        Fracionamento.Quantidade = 0
        Assert.Equal("Quantidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Fracionamento.Validar(Fracionamento)).Nome_Campo)
    End Sub

    ''' <summary>
    ''' The prices tab's grid (View_Prod_Serv_Altera_Precos, read again when announced) gets, on its refresh, a row per price
    ''' table with the current branch and its costs; another product read (P2) takes those rows away until its own refresh.
    ''' </summary>
    <Fact>
    Public Sub Aba_de_precos_lista_uma_linha_por_tabela_com_a_filial_e_os_custos()
        Dim Linhas As IEnumerable = Nothing
        Dim Grade As IEnumerable = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Cadastro As New Classe_ProdServ
                                                 AddHandler Cadastro.PropertyChanged, Sub(S, E) If E.PropertyName = "View_Prod_Serv_Altera_Precos" Then Grade = CObj(Cadastro).View_Prod_Serv_Altera_Precos
                                                 Cadastro.Controlador_Precos.Pesquisar(True)
                                                 Linhas = Grade
                                                 Cadastro.Acha1("P2", False)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {
                                                 {"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P2", .Nome = "Produto 2"}}},
                                                 {"Tabelas_Preco", {New Tabelas_Preco With {.Ordem = 1, .Nome = "Varejo"}, New Tabelas_Preco With {.Ordem = 2, .Nome = "Atacado"}}},
                                                 {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Tabela_Preco = 1, .Preco = 10D}}},
                                                 {"Filiais", {New Filiais With {.Ordem = 3, .Codigo = "001", .Razao_Social = "Matriz"}}},
                                                 {"Prod_Serv_Filial", {New Prod_Serv_Filial With {.Ordem_Filial = 3, .Preco_Custo = 6.2D, .Preco_Custo_Medio = 5.9D}}}})

        Assert.Null(Grade)
        Dim Precos = Linhas.Cast(Of Object)().ToList()
        Assert.Equal({"Varejo", "Atacado"}, Precos.Select(Function(L) CStr(L.Nome_Tabela_Preco)))
        Assert.Equal({10D, 0D}, Precos.Select(Function(L) CDec(L.Preco_Tabela)))
        Assert.All(Precos, Sub(L)
                               Assert.Equal("001", CStr(L.Codigo_Filial))
                               Assert.Equal("Matriz", CStr(L.Razao_Social_Filial))
                               Assert.Equal(5.9D, CDec(L.Preco_Medio))
                               Assert.Equal(6.2D, CDec(L.Ultimo_Preco))
                           End Sub)
    End Sub

    ''' <summary>
    ''' The price calculation tab: list price 10,00, supplier discount 5 %, IPI 10 % and ICMS 18 % typed in its boxes reach the cost
    ''' assistant where their bindings lead and Calcular shows the cost 8,74 in the cost box; "sobre o preço de venda" chosen in the
    ''' type list and 12,49 typed as the sale price leave a profit of 3,75 in the value the type change re-reads, and the save writes
    ''' them with the product (Gravar_Linha writes the assistant so; as a whole it names the photos' WPF images, not loaded here).
    ''' </summary>
    <Fact>
    Public Sub Aba_de_calculo_de_preco_leva_o_digitado_ao_assistente_e_grava_com_o_produto()
        Dim Caixa = Function(Nome As String, Propriedade As String) Campos_Ligados_Testes.Caminho("UC_ProdServ_Calculo_Preco_Custo", Nome, Propriedade)
        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Cadastro As New Classe_ProdServ
                Cadastro.Acha1("P1", False)
                For Each Digitado In {("Combo_Preco_Lista_Compra", 10D), ("Combo_Desc_Fornecedor_Compra", 5D), ("Combo_IPI_Compra", 10D), ("Combo_ICMS_Normal_Compra", 18D)}
                    Campos_Ligados_Testes.Escrever(Cadastro, Caixa(Digitado.Item1, "Text"), Digitado.Item2)
                Next
                Campos_Ligados_Testes.Escrever(Cadastro, Caixa("Perc_Lucro", "Valor"), 30D)
                Cadastro.Controlador_Custo.Calcular()
                Assert.Equal(8.74D, Campos_Ligados_Testes.Ler(Cadastro, Caixa("Combo_Preco_Total_Compra", "Text")))
                Assert.Equal(12.49D, Campos_Ligados_Testes.Ler(Cadastro, Caixa("Combo_Preco_Total_Venda", "Text")))

                Dim Tipos = GetType(S9_Ambiente.Enumerador.Prod_Serv_Assis_Custo_Tipo_Calculo).Assembly.GetType("S9_Ambiente.Enumerador." & Caixa("Combo_Tipo_Calculo", "Tipo_Enum").Split(":"c).Last().TrimEnd("}"c))
                Dim Venda = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Object)(Tipos).Single(Function(T) T.Nome = "CALCULAR SOBRE PRECO VENDA")
                Campos_Ligados_Testes.Escrever(Cadastro, Caixa("Combo_Tipo_Calculo", "SelectedValue"), Campos_Ligados_Testes.Ler(Venda, Caixa("Combo_Tipo_Calculo", "SelectedValuePath")))
                Campos_Ligados_Testes.Escrever(Cadastro, Caixa("Venda_Preco_Calculado_Local", "Valor"), 12.49D)
                Cadastro.Controlador_Custo.Calcular()
                Assert.Equal(False, Campos_Ligados_Testes.Ler(Cadastro, Caixa("Combo_Lucro_Sobre_Custo", "SelectedValue")))
                Assert.Equal(3.75D, Campos_Ligados_Testes.Ler(Cadastro, Caixa("TextBlock_Valor_Venda_Secundario", "Text")))
                Cadastro.Controlador_Custo.Gravar(Cadastro.Linha.Ordem)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Prod_Serv", {New Prod_Serv With {.Ordem = 5, .Codigo = "P1", .Nome = "Produto 1"}}}})

        Dim Gravado = Gravacao.Inserida("Prod_Serv_Assis_Custo")
        Assert.Equal({5D, 10D, 8.74D, 12.49D, 30.02D}, {"Ordem_Prod_Serv", "Compra_Preco_Lista", "Compra_Preco_Total", "Venda_Preco_Calculado", "Lucro_Percentual"}.Select(Function(C) CDec(Gravado(C))))
        Assert.Equal("0", Gravado("Tipo_Calculo"))
    End Sub

    ''' <summary>
    ''' "Camiseta Lisa" 1001 and "Camiseta Grade" 2001 typed in the register with the kinds chosen in its Tipo box (a plain product,
    ''' a grade product) pass the save's check with their codes, which the product search reads, and only 2001 passes the grade
    ''' typing's check; "Bone" 5001 with the kind left as it comes is refused on "Tipo" (the save as a whole names WPF images).
    ''' </summary>
    <Fact>
    Public Sub Tipo_Escolhido_No_Cadastro_E_Lido_Pela_Busca()
        Dim Gravados As New List(Of Prod_Serv)
        Dim Busca As Classe_ProdServ_Filtros = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Cadastro As New Classe_ProdServ
                For Each Digitado In {(Codigo:="1001", Nome:="Camiseta Lisa", Tipo:="Produto"), (Codigo:="2001", Nome:="Camiseta Grade", Tipo:="Produto com grade"), (Codigo:="5001", Nome:="Bone", Tipo:=CStr(Nothing))}
                    Cadastro.Nova_Linha()
                    Cadastro.Linha.Codigo = Digitado.Codigo
                    Cadastro.Linha.Nome = Digitado.Nome
                    If Digitado.Tipo Is Nothing Then
                        Assert.Equal("Tipo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Cadastro.Validar()).Nome_Campo)
                    Else
                        Campos_Ligados_Testes.Escolher(Cadastro, Classe_ProdServ_Tipo.Lista, "UC_ProdServ_Cadastrais", "Tipo", Digitado.Tipo)
                        Cadastro.Validar()
                        Gravados.Add(Cadastro.Linha)
                    End If
                Next
                Busca = New Classe_ProdServ_Filtros(False)
            End Sub)
        Assert.Equal({"1001", "2001"}, Classe_ProdServ.Filtrar(Gravados.AsQueryable(), "", Busca).Select(Function(P) P.Codigo).OrderBy(Function(C) C))
        Dim Grade = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv._Produto))
        Assert.Equal({"2001"}, Gravados.Where(Function(P) P.Tipo = Grade).Select(Function(P) P.Codigo))
    End Sub

End Class
