Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The product catalogue: the active products of the filters chosen (the product, class, subclass, group, family,
''' manufacturer and the supplier registered with the product; none: any), of the kind chosen (Tipo_Rel: those that
''' can be sold, those blocked for sale, or all), only those with a photo when Somente_Fotos, by name or by code, with
''' their price in the price table chosen (required) and, when Codigo_Barras and the kind is Todos (the screen disables
''' the bar code for the other kinds), their bar code (the EAN, else the code).
''' </summary>
Public Class Classe_Prod_Serv_Catalogo_Relatorio
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Subclasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Tipo_Rel As Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio = Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Todos
    ''' <summary>Which products are listed: those that can be sold (Vender), those blocked for sale (Não_Vender) or all.</summary>
    Public Property Tipo_Rel As Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio
        Get
            Return _Tipo_Rel
        End Get
        Set(value As Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio)
            SetProperty(_Tipo_Rel, value)
        End Set
    End Property

    Private _Tipo_Codigo As Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Codigo
    ''' <summary>The kind of bar code printed.</summary>
    Public Property Tipo_Codigo As Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Codigo
        Get
            Return _Tipo_Codigo
        End Get
        Set(value As Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Codigo)
            SetProperty(_Tipo_Codigo, value)
        End Set
    End Property

    Private _Codigo_Barras As Boolean = True
    ''' <summary>The bar code of each product is printed.</summary>
    Public Property Codigo_Barras As Boolean
        Get
            Return _Codigo_Barras
        End Get
        Set(value As Boolean)
            SetProperty(_Codigo_Barras, value)
        End Set
    End Property

    Private _Somente_Fotos As Boolean
    ''' <summary>Only the products that have a photo are listed.</summary>
    Public Property Somente_Fotos As Boolean
        Get
            Return _Somente_Fotos
        End Get
        Set(value As Boolean)
            SetProperty(_Somente_Fotos, value)
        End Set
    End Property

    Private _Ordem As Integer = 1
    ''' <summary>The order of the products: 1 by name, 2 by code.</summary>
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Tabela_Preco As Integer
    ''' <summary>The price table whose price is printed.</summary>
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Lista_Tabelas_Preco As List(Of Tabelas_Preco)
    ''' <summary>The price tables to choose from (read on first use; the first one is chosen when none is).</summary>
    Public ReadOnly Property Lista_Tabelas_Preco As List(Of Tabelas_Preco)
        Get
            If _Lista_Tabelas_Preco Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Tabelas_Preco = Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList()
                End Using
                If Ordem_Tabela_Preco = 0 AndAlso _Lista_Tabelas_Preco.Count > 0 Then Ordem_Tabela_Preco = _Lista_Tabelas_Preco(0).Ordem
            End If
            Return _Lista_Tabelas_Preco
        End Get
    End Property

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Prod_Serv_Catalogo)

    ''' <summary>Reads the products of the catalogue (Lista); the price table is required and some product must be found.</summary>
    Public Async Function Pesquisar_Catalogo() As Task
        If Ordem_Tabela_Preco = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela de Preço", "Escolha a tabela de preço.")
        Lista = Await Task.Run(Function()
                                   Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                       Return Consultar(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Precos)(),
                                                        Contexto.Set(Of Prod_Serv_Fornecedores)(), Contexto.Set(Of Prod_Serv_Fotos)())
                                   End Using
                               End Function)
        If Lista.Count = 0 Then Throw New Lista_Esta_Vazia("Catálogo", "Nenhum produto foi encontrado com os filtros escolhidos.")
    End Function

    ''' <summary>The products of the catalogue among Produtos, with their price in the table chosen (0 when it has none).</summary>
    Public Function Consultar(Produtos As IQueryable(Of Prod_Serv), Precos As IQueryable(Of Prod_Serv_Precos),
                              Fornecedores As IQueryable(Of Prod_Serv_Fornecedores), Fotos As IQueryable(Of Prod_Serv_Fotos)) As List(Of Linha_Prod_Serv_Catalogo)
        Dim Consulta = Classe_Base_Filtro_Prod_Serv(Of Prod_Serv).Produtos_Da_Classificacao(Produtos, {Chave_Filtro(Detalhe_Classe), Chave_Filtro(Detalhe_Subclasse),
                            Chave_Filtro(Detalhe_Grupos), Chave_Filtro(Detalhe_Familia), Chave_Filtro(Detalhe_Fabricante), 0, 0, 0}, 0).Where(Function(P) Not P.Inativo)
        Dim Produto = Chave_Filtro(Detalhe_Prod_Serv), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Tabela = Ordem_Tabela_Preco
        If Produto <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem = Produto)
        If Fornecedor <> 0 Then
            Dim Do_Fornecedor = Fornecedores.Where(Function(F) F.Ordem_Cli_For = Fornecedor).Select(Function(F) F.Ordem_Prod_Serv)
            Consulta = Consulta.Where(Function(P) Do_Fornecedor.Contains(P.Ordem))
        End If
        Select Case Tipo_Rel
            Case Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Vender : Consulta = Consulta.Where(Function(P) Not P.Bloqueado_Venda)
            Case Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Não_Vender : Consulta = Consulta.Where(Function(P) P.Bloqueado_Venda)
        End Select
        If Somente_Fotos Then
            Dim Com_Foto = Fotos.Where(Function(F) F.Foto IsNot Nothing AndAlso F.Foto <> "").Select(Function(F) F.Ordem_Prod_Serv)
            Consulta = Consulta.Where(Function(P) Com_Foto.Contains(P.Ordem))
        End If
        Consulta = If(Ordem = 2, Consulta.OrderBy(Function(P) P.Codigo_Ordenacao).ThenBy(Function(P) P.Codigo), Consulta.OrderBy(Function(P) P.Nome))
        Dim Lidos = Consulta.Select(Function(P) New With {P.Codigo, P.Nome, P.Cod_Fornec6,
                                        .Preco = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem AndAlso T.Ordem_Tabela_Preco = Tabela).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault()}).ToList()
        Return Lidos.Select(Function(L) New Linha_Prod_Serv_Catalogo With {
                                .Codigo = L.Codigo, .Nome = L.Nome, .Preco = If(L.Preco, 0D),
                                .Codigo_Barras = If(String.IsNullOrWhiteSpace(L.Cod_Fornec6), L.Codigo, L.Cod_Fornec6.Trim())}).ToList()
    End Function

    ''' <summary>Prints the products read, with their price and, when asked, their bar code (only for the kind Todos).</summary>
    Public Sub Abrir_Relatorio()
        Dim Modelo As New Modelo_Relatorio("Catálogo de Produtos")
        Modelo.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Preco", "Preço", "N2")
        If Codigo_Barras AndAlso Tipo_Rel = Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Relatorio.Todos Then Modelo.Coluna("Codigo_Barras", "Código de Barras")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Tabela de Preço", If(Lista_Tabelas_Preco.FirstOrDefault(Function(T) T.Ordem = Ordem_Tabela_Preco)?.Nome, ""))
        Modelo.Filtro("Produto", Detalhe_Prod_Serv.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_Subclasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
