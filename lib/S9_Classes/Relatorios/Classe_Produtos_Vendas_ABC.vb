Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' ABC curve of the products by value sold in a period (sales not deleted): of the branch, the class of customers,
''' the sellers and commissioned person chosen, and of the products of the supplier, manufacturer, class, subclass,
''' group, family and searches 1 to 3 chosen (all when none). From the product sold most down, those within
''' Percentual_A of the total are class A, the next within Percentual_B class B, the rest class C. Pesquisar reads
''' and classifies them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Produtos_Vendas_ABC
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Private _Percentual_A As Decimal = 80
    Private _Percentual_B As Decimal = 15

    Public Property Percentual_A As Decimal
        Get
            Return _Percentual_A
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_A, value)
        End Set
    End Property

    Public Property Percentual_B As Decimal
        Get
            Return _Percentual_B
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_B, value)
        End Set
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The supplier of the products.</summary>
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Comissionado As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the company gives its three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The products read by the last search, the one sold most first.</summary>
    Public Property Linhas As New List(Of Linha_Produto_ABC)


    ''' <summary>
    ''' Dates and both shares required (A and B together under 100%); the filters by class of customers, sellers and
    ''' commissioned person refused (Campo_Corporate) unless the licence grants the Corporate edition.
    ''' </summary>
    Private Sub Validar()
        Validar_Periodo()
        If Percentual_A <= 0 Then Throw New Campo_Obrigatorio_Branco("Percentual para produtos A")
        If Percentual_B <= 0 Then Throw New Campo_Obrigatorio_Branco("Percentual para produtos B")
        If Percentual_A + Percentual_B >= 100 Then
            Throw New Campo_Obrigatorio_Branco("Percentual para produtos B", "A soma dos percentuais A e B deve ser menor que 100%.")
        End If
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            For Each Filtro In {Tuple.Create(CType(Detalhe_Classe_Cliente, Detalhes_Sub_Tabela), "Classe Cliente"),
                                Tuple.Create(CType(Detalhe_Vendedor, Detalhes_Sub_Tabela), "Vendedor 1"),
                                Tuple.Create(CType(Detalhe_Vendedor2, Detalhes_Sub_Tabela), "Vendedor 2"),
                                Tuple.Create(CType(Detalhe_Comissionado, Detalhes_Sub_Tabela), "Comissionado")}
                If Chave_Filtro(Filtro.Item1) <> 0 Then Throw New Campo_Corporate(Filtro.Item2, Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            Next
        End If
    End Sub

    ''' <summary>
    ''' One line per product, the one sold most first, with its share of the total and the share summed down the
    ''' list (in %, two decimals), and its class: a product is in the class where its share begins, so the one that
    ''' crosses a limit stays in it.
    ''' </summary>
    Public Shared Function Classificar(Linhas As IEnumerable(Of Linha_Produto_ABC), Percentual_A As Decimal, Percentual_B As Decimal) As List(Of Linha_Produto_ABC)
        Dim Ordenadas = Linhas.OrderByDescending(Function(L) L.Total).ThenBy(Function(L) L.Nome).ToList()
        Dim Total = Ordenadas.Sum(Function(L) L.Total)
        Dim Acumulado As Decimal = 0, Anterior As Decimal = 0
        For Each Linha In Ordenadas
            Acumulado += Linha.Total
            Linha.Percentual = If(Total = 0, 0, Math.Round(Linha.Total * 100 / Total, 2))
            Linha.Percentual_Acumulado = If(Total = 0, 0, Math.Round(Acumulado * 100 / Total, 2))
            Linha.Curva = If(Anterior < Percentual_A, "A", If(Anterior < Percentual_A + Percentual_B, "B", "C"))
            Anterior = Linha.Percentual_Acumulado
        Next
        Return Ordenadas
    End Function

    ''' <summary>Reads the products sold of the filters and classifies them (Linhas); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar()
        Validar()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Cli_For), Classe_Cliente = Chave_Filtro(Detalhe_Classe_Cliente)
        Dim Vendedor1 = Chave_Filtro(Detalhe_Vendedor), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2), Comissionado = Chave_Filtro(Detalhe_Comissionado)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupos), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa_1), P2 = Chave_Filtro(Detalhe_Pesquisa_2), P3 = Chave_Filtro(Detalhe_Pesquisa_3)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)()
            Dim Vendidos = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                            Join M In Sem_Orcamentos(Contexto.Set(Of Movimento)()) On I.Ordem_Movimento Equals M.Ordem
                            Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                            Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals CType(P.Ordem, Integer?)
                            Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso Not I.Linha_Excluida AndAlso
                                  M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                  (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Classe_Cliente = 0 OrElse C.Ordem_Classe = Classe_Cliente) AndAlso
                                  (Vendedor1 = 0 OrElse M.Ordem_Vendedor1 = Vendedor1) AndAlso (Vendedor2 = 0 OrElse M.Ordem_Vendedor2 = Vendedor2) AndAlso
                                  (Comissionado = 0 OrElse I.Ordem_Comissionado = Comissionado) AndAlso
                                  (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                  (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                  (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                  (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                                  (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor))
                            Group New With {I.Quantidade, I.Preco_Total_Com_Desconto} By P.Ordem, P.Codigo, P.Nome Into Do_Produto = Group
                            Select New With {Ordem, Codigo, Nome,
                                             .Quantidade = Do_Produto.Sum(Function(X) X.Quantidade),
                                             .Total = Do_Produto.Sum(Function(X) X.Preco_Total_Com_Desconto)}).ToList()
            Linhas = Classificar(Vendidos.Select(Function(V) New Linha_Produto_ABC With {.Ordem_Prod_Serv = V.Ordem, .Codigo = V.Codigo, .Nome = V.Nome,
                                                                                     .Quantidade = V.Quantidade, .Total = V.Total}), Percentual_A, Percentual_B)
        End Using
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Nothing))
    End Sub

    ''' <summary>Prints the products read, under their class A, B or C with the subtotals of each.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Curva ABC de Produtos")
        Layout.Campo_Grupo = "Curva"
        Layout.Titulo_Grupo = "Curva "
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).
            Coluna("Total", "Total", "N2", True).Coluna("Percentual", "%", "N2", True).Coluna("Percentual_Acumulado", "% Acumulado", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Curva") With {.Text = "A até " & Percentual_A.ToString("N2") & "%, B até " & (Percentual_A + Percentual_B).ToString("N2") & "%"})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Cli_For.Valor_Detalhe)
        Layout.Filtro("Classe de Clientes", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Layout.Filtro("Comissionado", Detalhe_Comissionado.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa_1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa_2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa_3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
