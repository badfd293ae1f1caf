Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the product/service search: which kinds of item (Prod_Serv.Tipo N normal,
''' G grid, E edition, L lot, S serial, V service) it lists, records per page and whether the
''' text matches only the start of the name.
''' </summary>
Public Class Classe_ProdServ_Filtros
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela_Padrao As String = "Busca_ProdServ"

    ''' <summary>
    ''' Carregar: the filters start from those the user stored for the product search; otherwise
    ''' from the defaults, for this search only.
    ''' </summary>
    Public Sub New(Carregar As Boolean)
        Me.New(Nome_Tela_Padrao, Carregar)
    End Sub

    Public Sub New(Nome_Tela As String, Optional Carregar As Boolean = True)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela, "", Carregar)
        Carregar_Detalhes()
    End Sub

    Public Property Tipo_Normal As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Normal", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Normal") = value
        End Set
    End Property

    Public Property Tipo_Grade As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Grade", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Grade") = value
        End Set
    End Property

    Public Property Tipo_Edicao As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Edicao", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Edicao") = value
        End Set
    End Property

    Public Property Tipo_Lote As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Lote", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Lote") = value
        End Set
    End Property

    Public Property Tipo_Serie As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Serie", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Serie") = value
        End Set
    End Property

    Public Property Tipo_Servico As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Servico", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Servico") = value
        End Set
    End Property

    ''' <summary>Rows read per page of the search (0: the screen's own).</summary>
    ''' <summary>Whether services may be listed at all (False leaves them out whatever Tipo_Servico says).</summary>
    Public Property Permitir_Servico As Boolean
        Get
            Return Valor_Campo_Tipado("Permitir_Servico", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Permitir_Servico") = value
        End Set
    End Property

    Public Property Registros_Pagina As Integer
        Get
            Return Valor_Campo_Tipado("Registros_Pagina", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Registros_Pagina") = value
        End Set
    End Property

    Public Property Buscar_Apenas_Pelo_Inicio As Boolean
        Get
            Return Valor_Campo_Tipado("Buscar_Apenas_Pelo_Inicio", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Buscar_Apenas_Pelo_Inicio") = value
        End Set
    End Property

#Region "Classificação e situações"
    Public ReadOnly Property Detalhe_Classes As New Detalhes_Sub_Tabela(Of Classes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasses As New Detalhes_Sub_Tabela(Of Subclasses)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familias As New Detalhes_Sub_Tabela(Of Familias)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricantes As New Detalhes_Sub_Tabela(Of Fabricantes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Unidade_Venda As New Detalhes_Sub_Tabela(Of Unidades_Venda)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>Only the items of this value of the free search field 1 (0: any); the code field's choice when set.</summary>
    Public Property Ordem_Pesquisa1 As Integer
        Get
            Return Valor_Campo_Tipado("Ordem_Pesquisa1", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Ordem_Pesquisa1") = value
        End Set
    End Property

    Public Property Ordem_Pesquisa2 As Integer
        Get
            Return Valor_Campo_Tipado("Ordem_Pesquisa2", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Ordem_Pesquisa2") = value
        End Set
    End Property

    Public Property Ordem_Pesquisa3 As Integer
        Get
            Return Valor_Campo_Tipado("Ordem_Pesquisa3", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Ordem_Pesquisa3") = value
        End Set
    End Property

    ''' <summary>Only the items kept out of the price lists (Prod_Serv.Nao_Incluir_Tabela).</summary>
    Public Property Sit_Nao_Incluir_Listas As Boolean
        Get
            Return Valor_Campo_Tipado("Sit_Nao_Incluir_Listas", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Sit_Nao_Incluir_Listas") = value
        End Set
    End Property

    ''' <summary>Only the items that print no label (Prod_Serv.Nao_Imprimir_Etiqueta).</summary>
    Public Property Sit_Nao_Imprime_Etiqueta As Boolean
        Get
            Return Valor_Campo_Tipado("Sit_Nao_Imprime_Etiqueta", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Sit_Nao_Imprime_Etiqueta") = value
        End Set
    End Property

    ''' <summary>Only the items whose name takes a complement (Prod_Serv.Permite_Complemento).</summary>
    Public Property Sit_Complemento_Nome As Boolean
        Get
            Return Valor_Campo_Tipado("Sit_Complemento_Nome", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Sit_Complemento_Nome") = value
        End Set
    End Property

    ''' <summary>The code fields of the filters and the names their keys are kept under.</summary>
    Private Function Detalhes() As Dictionary(Of String, Detalhes_Sub_Tabela)
        Return New Dictionary(Of String, Detalhes_Sub_Tabela) From {
            {"Ordem_Classe", Detalhe_Classes}, {"Ordem_Subclasse", Detalhe_SubClasses}, {"Ordem_Grupo", Detalhe_Grupos},
            {"Ordem_Familia", Detalhe_Familias}, {"Ordem_Fabricante", Detalhe_Fabricantes}, {"Ordem_Unidade_Venda", Detalhe_Unidade_Venda}}
    End Function

    ''' <summary>The key chosen in a code field of the filters (0: none).</summary>
    Public Shared Function Ordem_Detalhe(Detalhe As Detalhes_Sub_Tabela) As Integer
        If Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar) Then Return 0
        Return CInt(Detalhe.Valor_Salvar)
    End Function

    ''' <summary>The key the filter of a code field stands for (0: any).</summary>
    Public Function Ordem_Filtro(Campo As String) As Integer
        Return Ordem_Detalhe(Detalhes()(Campo))
    End Function

    ''' <summary>The value of a free search field the search keeps to: the code field's choice, or the one kept (0: any).</summary>
    Public Function Ordem_Pesquisa(Numero As Integer) As Integer
        Dim Detalhe As Detalhes_Sub_Tabela = Choose(Numero, Detalhe_Pesquisa1, Detalhe_Pesquisa2, Detalhe_Pesquisa3)
        Dim Ordem = Ordem_Detalhe(Detalhe)
        If Ordem <> 0 Then Return Ordem
        Return CInt(Choose(Numero, Ordem_Pesquisa1, Ordem_Pesquisa2, Ordem_Pesquisa3))
    End Function

    Private Sub Carregar_Detalhes()
        For Each D In Detalhes()
            Dim Ordem = Valor_Campo_Tipado(D.Key, 0)
            If Ordem = 0 Then D.Value.Inicializar() Else D.Value.Valor_Salvar = Ordem
        Next
    End Sub

    ''' <summary>Keeps the filters, the code fields' choices included, for the next search.</summary>
    Public Overrides Sub Gravar_Lista()
        For Each D In Detalhes()
            Valor_Campo(D.Key) = Ordem_Detalhe(D.Value)
        Next
        Ordem_Pesquisa1 = Ordem_Pesquisa(1)
        Ordem_Pesquisa2 = Ordem_Pesquisa(2)
        Ordem_Pesquisa3 = Ordem_Pesquisa(3)
        MyBase.Gravar_Lista()
    End Sub
#End Region

    ''' <summary>The Tipo letters of Prod_Serv the search reads.</summary>
    Public Function Tipos_Selecionados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Tipo_Normal Then Tipos.Add("N")
        If Tipo_Grade Then Tipos.Add("G")
        If Tipo_Edicao Then Tipos.Add("E")
        If Tipo_Lote Then Tipos.Add("L")
        If Tipo_Serie Then Tipos.Add("S")
        If Tipo_Servico AndAlso Permitir_Servico Then Tipos.Add("V")
        Return Tipos
    End Function

    ''' <summary>Back to the default filters: every kind of item, whole name.</summary>
    Public Overridable Sub Limpar_Propriedades()
        Tipo_Normal = True
        Tipo_Grade = True
        Tipo_Edicao = True
        Tipo_Lote = True
        Tipo_Serie = True
        Tipo_Servico = True
        Permitir_Servico = True
        Registros_Pagina = 0
        Buscar_Apenas_Pelo_Inicio = False
        For Each D In Detalhes()
            D.Value.Inicializar()
        Next
        Detalhe_Pesquisa1.Inicializar()
        Detalhe_Pesquisa2.Inicializar()
        Detalhe_Pesquisa3.Inicializar()
        Ordem_Pesquisa1 = 0
        Ordem_Pesquisa2 = 0
        Ordem_Pesquisa3 = 0
        Sit_Nao_Incluir_Listas = False
        Sit_Nao_Imprime_Etiqueta = False
        Sit_Complemento_Nome = False
    End Sub

End Class
