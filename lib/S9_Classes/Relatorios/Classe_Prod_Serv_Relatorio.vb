Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The products register report: the products and services of the filters chosen (product, class, subclass, group,
''' family, manufacturer, supplier registered with the product, the three custom searches, the tax classes of exit and
''' entry, the note message, the NCM, the origin and the item kind; none: any), of the kind chosen (products, services
''' or both), active or inactive, stock controlled or not, blocked for sale or for movement or not, for internal use or
''' not, by name or by code. Each line has the code (or the additional code or bar code chosen in its place) and the
''' name, and when asked the price of the price table chosen, the location in the branch chosen, the last purchase (at
''' the branch chosen; any when none; only in the products list) and, in the internal report, the additional code
''' chosen. The advanced print (Relatorio_Avancado) also keeps, when asked, the products registered in a period.
''' </summary>
Public Class Classe_Prod_Serv_Relatorio
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_ProdServ_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_ProdServ_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Imposto_Saida As New Detalhes_Sub_Tabela(Of Classe_Imposto)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Imposto_Entrada As New Detalhes_Sub_Tabela(Of Classe_Imposto)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Mensagem_Nota As New Detalhes_Sub_Tabela(Of Mensagens_Nota)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_NCM As New Detalhes_Sub_Tabela(Of NCM)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The branch of the last purchase.</summary>
    Public ReadOnly Property Filial_Selecionada As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The branch whose locations are printed.</summary>
    Public ReadOnly Property Detalhe_Filial_Localizacao As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three custom product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Private _Prod_Serv As Tipo_Relatorio_Prod_Serv_Prod_Serv = Tipo_Relatorio_Prod_Serv_Prod_Serv.Produto_E_Servico
    ''' <summary>Products, services or both.</summary>
    Public Property Prod_Serv As Tipo_Relatorio_Prod_Serv_Prod_Serv
        Get
            Return _Prod_Serv
        End Get
        Set(value As Tipo_Relatorio_Prod_Serv_Prod_Serv)
            SetProperty(_Prod_Serv, value)
        End Set
    End Property

    Private _Tipo_Relatorio As Integer
    ''' <summary>The code of the report kind (Tipo_Relatorio_Prod_Serv_Tipo_Relatorio): the products list or the internal report.</summary>
    Public Property Tipo_Relatorio As Integer
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    ''' <summary>Which products by each yes/no mark: 0 all, 1 those with it, 2 those without it.</summary>
    Public Property Ativos As Integer = 1
    Public Property Controle As Integer
    Public Property Bloqueado_Venda As Integer
    Public Property Bloqueado_Movimento As Integer
    Public Property Uso_Interno As Integer

    ''' <summary>The origin of the goods (-1: any).</summary>
    Public Property Origem_Mercadoria As Integer = -1
    ''' <summary>The item kind ("" or Nothing: any).</summary>
    Public Property Tipo_Item As String

    ''' <summary>1 by name, 2 by code.</summary>
    Public Property Ordem As Integer = 1

    Public Property Imprimir_Preco As Boolean
    Public Property Ordem_Tabela_Preco As Integer
    Public Property Imprimir_Localizacao As Boolean
    Public Property Imprimir_Ultima_Compra As Boolean
    ''' <summary>The code printed in place of the product's code: 1 to 5 an additional code, 6 the bar code.</summary>
    Public Property Trocar_Codigo As Boolean
    Public Property Codigo_Troca As Integer = 6
    ''' <summary>The additional code (1 to 5) printed in the internal report (0: none).</summary>
    Public Property Codigo_Adicional As Integer

    ''' <summary>The advanced print: the period of registration below is honoured.</summary>
    Public Property Relatorio_Avancado As Boolean
    Public Property Imprimir_Periodo As Boolean
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?

    Private _Lista_Tabelas_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables to choose from (read on first use).</summary>
    Public ReadOnly Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Lista_Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList()
                End Using
            End If
            Return _Lista_Tabelas_Preco
        End Get
    End Property

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Prod_Serv_Relatorio)

    ''' <summary>Takes the product of a typed code (blank: none) as the product filter; an unknown code is refused.</summary>
    Public Sub Consulta_Produto(Codigo As String)
        If String.IsNullOrWhiteSpace(Codigo) Then
            Detalhe_Prod_Serv.Inicializar()
            Exit Sub
        End If
        Dim Produto = Funcoes_Util_Dados.Encontra_Produto(Codigo)
        If Not Produto.Existe Then Throw New Campo_Incorreto("Produto", "Produto '" & Codigo & "' não encontrado.")
        Detalhe_Prod_Serv.Desabilita_Buscas = True
        Detalhe_Prod_Serv.Valor_Salvar = Produto.Ordem
        Detalhe_Prod_Serv.Valor_Chave = Codigo
        Detalhe_Prod_Serv.Valor_Detalhe = Produto.Nome
        Detalhe_Prod_Serv.Desabilita_Buscas = False
    End Sub

    ''' <summary>Checks the fields the columns and the period need (each error names its field).</summary>
    Public Sub Validar()
        If Imprimir_Preco AndAlso Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preço", "Escolha a tabela de preço.")
        If Imprimir_Localizacao AndAlso Chave_Filtro(Detalhe_Filial_Localizacao) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial Localizacao", "Escolha a filial das localizações.")
        If Relatorio_Avancado AndAlso Imprimir_Periodo Then
            If Data_Inicial Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
            If Data_Final Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
            If Data_Final < Data_Inicial Then Throw New Campo_Incorreto("Data Final", "A data final deve ser igual ou posterior à data inicial.")
        End If
    End Sub

    ''' <summary>Checks the fields and reads the products of the report (Lista), away from the screen's thread.</summary>
    Public Async Function Pesquisar_Prod_Serv() As Task
        Validar()
        Lista = Await Task.Run(Function()
                                   Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                       Dim Linhas = Consultar(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Precos)(), Contexto.Set(Of Prod_Serv_Fornecedores)(),
                                                              Contexto.Set(Of View_Prod_Serv_Localizacoes)(), Contexto.Set(Of Localizacoes)())
                                       If Imprimir_Ultima_Compra AndAlso Relacao_Produtos() Then Ler_Ultimas_Compras(Contexto, Linhas)
                                       Return Linhas
                                   End Using
                               End Function)
    End Function

    Private Function Relacao_Produtos() As Boolean
        Return Tipo_Relatorio = CInt(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo_Relatorio_Prod_Serv_Tipo_Relatorio.Relacao_Produtos))
    End Function

    Private Shared Function Marca(Consulta As IQueryable(Of Prod_Serv), Escolha As Integer, Com As Linq.Expressions.Expression(Of Func(Of Prod_Serv, Boolean)),
                                  Sem As Linq.Expressions.Expression(Of Func(Of Prod_Serv, Boolean))) As IQueryable(Of Prod_Serv)
        Select Case Escolha
            Case 1 : Return Consulta.Where(Com)
            Case 2 : Return Consulta.Where(Sem)
            Case Else : Return Consulta
        End Select
    End Function

    ''' <summary>The products of the report among Produtos, with the columns asked for.</summary>
    Public Function Consultar(Produtos As IQueryable(Of Prod_Serv), Precos As IQueryable(Of Prod_Serv_Precos), Fornecedores As IQueryable(Of Prod_Serv_Fornecedores),
                              Localizacoes_Produto As IQueryable(Of View_Prod_Serv_Localizacoes), Nomes_Localizacao As IQueryable(Of Localizacoes)) As List(Of Linha_Prod_Serv_Relatorio)
        Dim Consulta = Classe_Base_Filtro_Prod_Serv(Of Prod_Serv).Produtos_Da_Classificacao(Produtos, {Chave_Filtro(Detalhe_ProdServ_Classe), Chave_Filtro(Detalhe_ProdServ_SubClasse),
                            Chave_Filtro(Detalhe_Grupo), Chave_Filtro(Detalhe_Familia), Chave_Filtro(Detalhe_Fabricante),
                            Chave_Filtro(Detalhe_Pesquisa_1), Chave_Filtro(Detalhe_Pesquisa_2), Chave_Filtro(Detalhe_Pesquisa_3)}, 0)
        Dim Produto = Chave_Filtro(Detalhe_Prod_Serv), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Dim Saida = Chave_Filtro(Detalhe_Imposto_Saida), Entrada = Chave_Filtro(Detalhe_Imposto_Entrada)
        Dim Mensagem = Chave_Filtro(Detalhe_Mensagem_Nota), Ncm = Chave_Filtro(Detalhe_NCM), Origem = Origem_Mercadoria, Item = Tipo_Item
        If Produto <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem = Produto)
        If Fornecedor <> 0 Then
            Dim Do_Fornecedor = Fornecedores.Where(Function(F) F.Ordem_Cli_For = Fornecedor).Select(Function(F) F.Ordem_Prod_Serv)
            Consulta = Consulta.Where(Function(P) Do_Fornecedor.Contains(P.Ordem))
        End If
        If Saida <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Classe_Imposto_Saida = Saida)
        If Entrada <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Classe_Imposto_Entrada = Entrada)
        If Mensagem <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Mensagem_Nota = Mensagem)
        If Ncm <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_NCM = Ncm)
        If Origem >= 0 Then Consulta = Consulta.Where(Function(P) P.Origem = Origem)
        If Not String.IsNullOrEmpty(Item) Then Consulta = Consulta.Where(Function(P) P.Tipo_Item = Item)

        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Select Case Prod_Serv
            Case Tipo_Relatorio_Prod_Serv_Prod_Serv.Produto : Consulta = Consulta.Where(Function(P) P.Tipo <> Servico)
            Case Tipo_Relatorio_Prod_Serv_Prod_Serv.Servico : Consulta = Consulta.Where(Function(P) P.Tipo = Servico)
        End Select
        Consulta = Marca(Consulta, Ativos, Function(P) Not P.Inativo, Function(P) P.Inativo)
        Consulta = Marca(Consulta, Uso_Interno, Function(P) P.Uso_Interno, Function(P) Not P.Uso_Interno)
        ' Stock control and the blocks are marks of products: with both kinds chosen the screen disables them.
        If Prod_Serv <> Tipo_Relatorio_Prod_Serv_Prod_Serv.Produto_E_Servico Then
            Consulta = Marca(Consulta, Controle, Function(P) P.Controla_Estoque <> 0, Function(P) P.Controla_Estoque = 0)
            Consulta = Marca(Consulta, Bloqueado_Venda, Function(P) P.Bloqueado_Venda, Function(P) Not P.Bloqueado_Venda)
            Consulta = Marca(Consulta, Bloqueado_Movimento, Function(P) P.Bloqueado_Movimento, Function(P) Not P.Bloqueado_Movimento)
        End If
        If Relatorio_Avancado AndAlso Imprimir_Periodo AndAlso Data_Inicial.HasValue AndAlso Data_Final.HasValue Then
            Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(P) P.Data_Cadastro >= De AndAlso P.Data_Cadastro < Ate)
        End If
        Consulta = If(Ordem = 2, Consulta.OrderBy(Function(P) P.Codigo_Ordenacao).ThenBy(Function(P) P.Codigo), Consulta.OrderBy(Function(P) P.Nome))

        Dim Tabela = If(Imprimir_Preco, Ordem_Tabela_Preco, -1)
        Dim Filial = If(Imprimir_Localizacao, Chave_Filtro(Detalhe_Filial_Localizacao), -1)
        Dim Lidos = Consulta.Select(Function(P) New With {.Produto = P,
                                        .Preco = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem AndAlso T.Ordem_Tabela_Preco = Tabela).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault(),
                                        .Localizacao = (From L In Localizacoes_Produto Join N In Nomes_Localizacao On L.Ordem_Localizacao Equals N.Ordem
                                                        Where L.Ordem_Prod_Serv = P.Ordem AndAlso L.Ordem_Filial = Filial Select N.Nome).FirstOrDefault()}).ToList()
        Dim Adicional = If(Relacao_Produtos(), 0, Codigo_Adicional)
        Return Lidos.Select(Function(L) New Linha_Prod_Serv_Relatorio With {
                                .Ordem_Prod_Serv = L.Produto.Ordem,
                                .Codigo = If(Trocar_Codigo AndAlso Not String.IsNullOrWhiteSpace(Codigo_Do_Produto(L.Produto, Codigo_Troca)), Codigo_Do_Produto(L.Produto, Codigo_Troca).Trim(), L.Produto.Codigo),
                                .Nome = L.Produto.Nome, .Codigo_Adicional = Codigo_Do_Produto(L.Produto, Adicional),
                                .Preco = If(L.Preco, 0D), .Localizacao = L.Localizacao, .Data_Cadastro = L.Produto.Data_Cadastro}).ToList()
    End Function

    ''' <summary>The additional code 1 to 5 or the bar code (6) of a product ("" for 0).</summary>
    Private Shared Function Codigo_Do_Produto(P As Prod_Serv, Qual As Integer) As String
        Select Case Qual
            Case 1 : Return P.Cod_Fornec1
            Case 2 : Return P.Cod_Fornec2
            Case 3 : Return P.Cod_Fornec3
            Case 4 : Return P.Cod_Fornec4
            Case 5 : Return P.Cod_Fornec5
            Case 6 : Return P.Cod_Fornec6
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>Fills the date and unit price of the newest purchase of each product (at the branch chosen; any when none).</summary>
    Private Sub Ler_Ultimas_Compras(Contexto As S9DbContext, Linhas As List(Of Linha_Prod_Serv_Relatorio))
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Filial = Chave_Filtro(Filial_Selecionada)
        Dim Compras = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                       Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                       Where M.Entrada_Saida = Entrada AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso Not M.Apagado AndAlso
                             Not I.Linha_Excluida AndAlso I.Ordem_Prod_Serv IsNot Nothing
                       Select New With {.Produto = I.Ordem_Prod_Serv.Value, M.Data, M.Sequencia, I.Preco_Unitario}).ToList()
        Dim Ultimas = Compras.GroupBy(Function(C) C.Produto).ToDictionary(Function(G) G.Key, Function(G) G.OrderByDescending(Function(C) C.Data).ThenByDescending(Function(C) C.Sequencia).First())
        For Each Linha In Linhas
            If Ultimas.ContainsKey(Linha.Ordem_Prod_Serv) Then
                Linha.Ultima_Compra = Ultimas(Linha.Ordem_Prod_Serv).Data
                Linha.Preco_Ultima_Compra = Ultimas(Linha.Ordem_Prod_Serv).Preco_Unitario
            End If
        Next
    End Sub

    ''' <summary>Prints the products read with the columns asked for and the filters chosen.</summary>
    Public Sub Abrir_Relatorios()
        Dim Relacao = Relacao_Produtos()
        Dim Modelo As New Modelo_Relatorio(If(Relacao, "Relação de Produtos e Serviços", "Produtos e Serviços - Relatório Interno"))
        Modelo.Coluna("Codigo", "Código").Coluna("Nome", "Produto / Serviço")
        If Not Relacao AndAlso Codigo_Adicional <> 0 Then Modelo.Coluna("Codigo_Adicional", "Código Adicional " & Codigo_Adicional)
        If Imprimir_Preco Then Modelo.Coluna("Preco", "Preço", "N2")
        If Imprimir_Localizacao Then Modelo.Coluna("Localizacao", "Localização")
        If Relacao AndAlso Imprimir_Ultima_Compra Then Modelo.Coluna("Ultima_Compra", "Última Compra", "dd/MM/yyyy").Coluna("Preco_Ultima_Compra", "Preço Compra", "N2")
        If Relatorio_Avancado AndAlso Imprimir_Periodo Then Modelo.Coluna("Data_Cadastro", "Cadastro", "dd/MM/yyyy")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Imprimir_Preco Then Modelo.Filtro("Tabela de Preço", If(Lista_Tabelas_Preco.FirstOrDefault(Function(T) T.Ordem = Ordem_Tabela_Preco)?.Nome, ""))
        If Imprimir_Localizacao Then Modelo.Filtro("Localização da Filial", Detalhe_Filial_Localizacao.Valor_Detalhe)
        If Relacao AndAlso Imprimir_Ultima_Compra Then Modelo.Filtro("Compras da Filial", Filial_Selecionada.Valor_Detalhe)
        If Relatorio_Avancado AndAlso Imprimir_Periodo Then Modelo.Filtro("Cadastrados de", Format(Data_Inicial, "dd/MM/yyyy") & " a " & Format(Data_Final, "dd/MM/yyyy"))
        Modelo.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_ProdServ_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_ProdServ_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa_1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa_2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa_3.Valor_Detalhe)
        Modelo.Filtro("Classe de Imposto de Saída", Detalhe_Imposto_Saida.Valor_Detalhe)
        Modelo.Filtro("Classe de Imposto de Entrada", Detalhe_Imposto_Entrada.Valor_Detalhe)
        Modelo.Filtro("Mensagem para Nota", Detalhe_Mensagem_Nota.Valor_Detalhe)
        Modelo.Filtro("NCM", Detalhe_NCM.Valor_Chave)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
