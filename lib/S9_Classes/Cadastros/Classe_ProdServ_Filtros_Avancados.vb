Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the advanced product search, kept per branch, user and search (consulta 1 or 2
''' and the screen that opens it): besides the kinds of item of Classe_ProdServ_Filtros, whether
''' products or services are listed (Tipo_Prod_Serv, the code of a Tipo_Item), the industry kind,
''' how many rows a page shows, items without stock and fractioned items, and the manufacturer.
''' </summary>
Public Class Classe_ProdServ_Filtros_Avancados
    Inherits Classe_ProdServ_Filtros

    ''' <summary>Products or services (the code is the Prod_Serv.Tipo of services, V, or P for products).</summary>
    Public Enum Tipo_Item
        <Enumerador("P", "Produtos")> Produto
        <Enumerador("P", "Produtos")> Somente_Produto = Produto
        <Enumerador("V", "Serviços")> Servico
        <Enumerador("V", "Serviços")> Serv = Servico
        <Enumerador("V", "Serviços")> Consulta_2 = Servico
    End Enum

    ''' <summary>How many rows a page of the search shows (0: all).</summary>
    Public Enum Quantidades_Exibicao
        Todos = 0
        Todos_Fracionamento = Todos
        Com_Codigo_De_Barras_E_Valor_Custo = Todos
        item_20 = 20
        D_100 = 100
        V100 = D_100
        _100_Por_Pagina = D_100
    End Enum

    ''' <summary>The industry kind of the items listed.</summary>
    Public Enum Tipos_Industria
        Todos
        Ambos
        Mista
        Vestuario
    End Enum

    ''' <summary>The manufacturer of the items listed (none: any).</summary>
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>
    ''' Tipo: the search (its filters are kept apart for consulta 1 and 2); Tela: the screen that
    ''' opens it; Desconsiderar_Filtros_Gravados: start from the defaults instead of the stored filters.
    ''' </summary>
    Public Sub New(Tipo As Tipo_Busca_Avancada_Prod_Serv, Tela As String, Desconsiderar_Filtros_Gravados As Boolean)
        MyBase.New("Busca_Avancada_" & CInt(If(Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1, Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1, Tipo_Busca_Avancada_Prod_Serv.TipoConsulta2)) & If(String.IsNullOrEmpty(Tela), "", "_" & Tela),
                   Not Desconsiderar_Filtros_Gravados)
    End Sub

    ''' <summary>The kinds of item the search's type list offers: one entry per code of Tipo_Item (products, services).</summary>
    Public ReadOnly Property Lista_Tipos_Item As Lista_Combo
        Get
            Return New Lista_Combo(Ex_Enumeradores.Listar(Of Tipo_Item)(Nothing).GroupBy(Function(E) E.Codigo).Select(Function(G) G.First()))
        End Get
    End Property

    ''' <summary>The code of the Tipo_Item listed (empty: products and services).</summary>
    Public Property Tipo_Prod_Serv As String
        Get
            Return Valor_Campo_Tipado("Tipo_Prod_Serv", "")
        End Get
        Set(value As String)
            Valor_Campo("Tipo_Prod_Serv") = value
        End Set
    End Property

    Public Property Industria As Tipos_Industria
        Get
            Return CType(Valor_Campo_Tipado("Industria", CInt(Tipos_Industria.Todos)), Tipos_Industria)
        End Get
        Set(value As Tipos_Industria)
            Valor_Campo("Industria") = CInt(value)
        End Set
    End Property

    Public Property Quantidade_Exibicao As Quantidades_Exibicao
        Get
            Return CType(Valor_Campo_Tipado("Quantidade_Exibicao", CInt(Quantidades_Exibicao.item_20)), Quantidades_Exibicao)
        End Get
        Set(value As Quantidades_Exibicao)
            Valor_Campo("Quantidade_Exibicao") = CInt(value)
        End Set
    End Property

    ''' <summary>Whether items without stock are listed.</summary>
    Public Property Mostrar_Sem_Estoque As Boolean
        Get
            Return Valor_Campo_Tipado("Mostrar_Sem_Estoque", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Mostrar_Sem_Estoque") = value
        End Set
    End Property

    ''' <summary>Whether the items sold in fractions are listed with their fractions.</summary>
    Public Property Permitir_Fracionamento As Boolean
        Get
            Return Valor_Campo_Tipado("Permitir_Fracionamento", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Permitir_Fracionamento") = value
        End Set
    End Property

    ''' <summary>Text the items' observation must hold (empty: any).</summary>
    Public Property Observacao As String
        Get
            Return Valor_Campo_Tipado("Observacao", "")
        End Get
        Set(value As String)
            Valor_Campo("Observacao") = value
        End Set
    End Property

    ''' <summary>Back to the default filters: products and services of every kind and industry, 20 a page.</summary>
    Public Overrides Sub Limpar_Propriedades()
        MyBase.Limpar_Propriedades()
        Tipo_Prod_Serv = ""
        Industria = Tipos_Industria.Todos
        Quantidade_Exibicao = Quantidades_Exibicao.item_20
        Mostrar_Sem_Estoque = True
        Permitir_Fracionamento = False
        Observacao = ""
        Detalhe_Fabricante.Inicializar()
    End Sub

End Class
