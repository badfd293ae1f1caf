Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the last purchase of each product (a Corporate report, as its screen checks): among the entries of the
''' branch chosen (required), from the supplier chosen (all when none), the newest purchase of each product of the
''' classification filters (all when none; the inactive ones only when asked), with its supplier, quantity and unit
''' price; listed by product, grouped by supplier or newest first (Tipo).
''' </summary>
Public Class Classe_Ultima_Compra_Relatorio
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three custom product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public Property Tipo As Tipo_Ultima_Compra_Relatorio
    Public ReadOnly Property Lista_Tipos As JaltaRio_Funcoes.Lista_Combo = JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Tipo_Ultima_Compra_Relatorio)(GetType(Tipo_Ultima_Compra_Relatorio))
    ''' <summary>The inactive products too.</summary>
    Public Property Inativos As Boolean
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1
    ''' <summary>The product's cost in the branch, average cost or price of a table (Tabela_Custo, as the inventory report lists them) is printed.</summary>
    Public Property Mostrar_Custo As Boolean
    Public Property Tabela_Custo As Integer = Classe_Inventario_Relatorio.Preco_Custo

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Ultima_Compra)


    ''' <summary>The newest purchase of each product among the purchase lines given, in the order of the kind.</summary>
    Public Shared Function Ultimas(Compras As IEnumerable(Of Linha_Ultima_Compra), Tipo As Tipo_Ultima_Compra_Relatorio) As List(Of Linha_Ultima_Compra)
        Dim Lista = Compras.GroupBy(Function(C) C.Ordem_Prod_Serv).
            Select(Function(G) G.OrderByDescending(Function(C) C.Data).ThenByDescending(Function(C) C.Sequencia).First())
        Select Case Tipo
            Case Tipo_Ultima_Compra_Relatorio.Por_Fornecedor : Return Lista.OrderBy(Function(L) L.Fornecedor).ThenBy(Function(L) L.Produto).ToList()
            Case Tipo_Ultima_Compra_Relatorio.Por_Data : Return Lista.OrderByDescending(Function(L) L.Data).ThenBy(Function(L) L.Produto).ToList()
            Case Else : Return Lista.OrderBy(Function(L) L.Produto).ToList()
        End Select
    End Function

    ''' <summary>The operation kinds of a purchase (Movimento.Tipo_Operacao): a purchase and a purchase of consigned goods; returns, transfers and adjustments are no purchase.</summary>
    Public Shared ReadOnly Property Tipos_Compra As List(Of String) =
        {Enumerador.Operacao_Entrada.Compra, Enumerador.Operacao_Entrada.Compra_Consignado}.Select(Function(T) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T))).ToList()

    ''' <summary>Checks the branch and reads the last purchases, away from the screen's thread.</summary>
    Public Function Pesquisar_Ultimas_Compras() As Task
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Com_Inativos = Inativos, Tipo_Lista = Tipo
        Return Task.Run(Sub()
                            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada)), Compra = Tipos_Compra
                            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                Dim Compras = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                               Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                               Join F In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals F.Ordem
                                               Join P In Contexto.Set(Of Prod_Serv)() On I.Ordem_Prod_Serv Equals P.Ordem
                                               Where M.Entrada_Saida = Entrada AndAlso Compra.Contains(M.Tipo_Operacao) AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso
                                                     Not I.Linha_Excluida AndAlso (Fornecedor = 0 OrElse M.Ordem_Cli_For = Fornecedor) AndAlso (Com_Inativos OrElse Not P.Inativo) AndAlso
                                                     (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                                     (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                                     (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                                     (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                                               Select New Linha_Ultima_Compra With {.Ordem_Prod_Serv = P.Ordem, .Codigo = P.Codigo, .Produto = P.Nome, .Data = M.Data,
                                                                                    .Sequencia = M.Sequencia, .Fornecedor = F.Nome, .Quantidade = I.Quantidade,
                                                                                    .Preco_Unitario = I.Preco_Unitario}).ToList()
                                Linhas = Ultimas(Compras, Tipo_Lista)
                                Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Linhas.Select(Function(L) L.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
                                Dim Custos = If(Mostrar_Custo, Classe_Inventario_Relatorio.Valores(Tabela_Custo, Filial, Contexto.Set(Of Prod_Serv_Filial)().AsNoTracking(),
                                                                                                   Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking()), New Dictionary(Of Integer, Decimal))
                                For Each Linha In Linhas
                                    Linha.Codigo = Codigo(Linha.Codigo)
                                    If Custos.ContainsKey(Linha.Ordem_Prod_Serv) Then Linha.Custo = Custos(Linha.Ordem_Prod_Serv)
                                Next
                            End Using
                        End Sub)
    End Function

    ''' <summary>Prints the lines read, a group per supplier when by supplier.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Última Compra dos Produtos")
        If Tipo = Tipo_Ultima_Compra_Relatorio.Por_Fornecedor Then
            Layout.Campo_Grupo = "Fornecedor"
            Layout.Titulo_Grupo = "Fornecedor: "
        End If
        Layout.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
        If Tipo <> Tipo_Ultima_Compra_Relatorio.Por_Fornecedor Then Layout.Coluna("Fornecedor", "Fornecedor")
        Layout.Coluna("Data", "Última compra", "dd/MM/yyyy").Coluna("Quantidade", "Quantidade", "N3").Coluna("Preco_Unitario", "Preço unitário", "N2")
        If Mostrar_Custo Then Layout.Coluna("Custo", "Custo", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
