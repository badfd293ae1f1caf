Imports S9_Ambiente
Imports S9_Classe_Dados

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
    End Sub

End Class
