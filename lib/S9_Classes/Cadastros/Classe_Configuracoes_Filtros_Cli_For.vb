Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The filters of the customer/supplier search, kept per branch, user and screen: the types
''' searched (Cli_For.Tipo C, R, F, O, U, T, S), active/inactive, city, branch, records per page and
''' whether the text matches only the start of the name.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Cli_For
    Inherits Classe_Configuracoes_Filtros_Ativo_Inativo

    ''' <summary>True once a screen has set the filters it needs (they are set only once).</summary>
    Public Property Configurado As Boolean

    Public Sub New(Nome_Tela As String)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela, "", True)
    End Sub

    ''' <summary>
    ''' Carregar: the filters start from those the user stored for the search Nome_Tela; otherwise
    ''' from the defaults, for this search only.
    ''' </summary>
    Public Sub New(Carregar As Boolean, Nome_Tela As String)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela, "", Carregar)
    End Sub

    Public Property Tipo_Cliente As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Cliente", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Cliente") = value
        End Set
    End Property

    Public Property Tipo_Revendedor As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Revendedor", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Revendedor") = value
        End Set
    End Property

    Public Property Tipo_Fornecedor As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Fornecedor", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Fornecedor") = value
        End Set
    End Property

    Public Property Tipo_Outros As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Outros", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Outros") = value
        End Set
    End Property

    Public Property Tipo_Funcionario As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Funcionario", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Funcionario") = value
        End Set
    End Property

    Public Property Tipo_Transportadora As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Transportadora", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Transportadora") = value
        End Set
    End Property

    Public Property Tipo_Comissionado As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Comissionado", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Comissionado") = value
        End Set
    End Property

    ''' <summary>Only the rows of the branch the user is working at.</summary>
    Public Property Somente_Filial_Atual As Boolean
        Get
            Return Valor_Campo_Tipado("Somente_Filial_Atual", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Somente_Filial_Atual") = value
        End Set
    End Property

    Public Property Cidade As String
        Get
            Return Valor_Campo_Tipado("Cidade", "")
        End Get
        Set(value As String)
            Valor_Campo("Cidade") = value
        End Set
    End Property

    Public Property UF As String
        Get
            Return Valor_Campo_Tipado("UF", "")
        End Get
        Set(value As String)
            Valor_Campo("UF") = value
        End Set
    End Property

    Public Property Ordenar_Codigo As Boolean
        Get
            Return Valor_Campo_Tipado("Ordenar_Codigo", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Ordenar_Codigo") = value
        End Set
    End Property

    ''' <summary>
    ''' The code of an Enumerador.Cli_For_Tipo_Filtro: Somente_Clientes searches customers only,
    ''' whatever the types checked; empty follows the types.
    ''' </summary>
    Public Property Tipo_Filtro As String
        Get
            Return Valor_Campo_Tipado("Tipo_Filtro", "")
        End Get
        Set(value As String)
            Valor_Campo("Tipo_Filtro") = value
        End Set
    End Property

    ''' <summary>The Tipo letters of Cli_For the search reads.</summary>
    Public Function Tipos_Selecionados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Tipo_Filtro = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Cli_For_Tipo_Filtro.Somente_Clientes)) Then
            Tipos.Add("C")
            Return Tipos
        End If
        If Tipo_Cliente Then Tipos.Add("C")
        If Tipo_Revendedor Then Tipos.Add("R")
        If Tipo_Fornecedor Then Tipos.Add("F")
        If Tipo_Outros Then Tipos.Add("O")
        If Tipo_Funcionario Then Tipos.Add("U")
        If Tipo_Transportadora Then Tipos.Add("T")
        If Tipo_Comissionado Then Tipos.Add("S")
        Return Tipos
    End Function

    ''' <summary>Back to the default filters: every type, active rows only, whole name.</summary>
    Public Sub Limpar_Propriedades()
        Tipo_Cliente = True
        Tipo_Revendedor = True
        Tipo_Fornecedor = True
        Tipo_Outros = True
        Tipo_Funcionario = True
        Tipo_Transportadora = True
        Tipo_Comissionado = True
        Ativo = True
        Todos_Ativo_Inativo = False
        Cidade = ""
        UF = ""
        Inativo = False
        Somente_Filial_Atual = False
        Registros_Pagina = 0
        Buscar_Apenas_Pelo_Inicio = False
        Ordenar_Codigo = False
        Tipo_Filtro = ""
    End Sub

End Class
