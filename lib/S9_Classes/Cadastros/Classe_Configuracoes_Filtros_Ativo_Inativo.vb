Imports S9_Classe_Dados

''' <summary>
''' The search filters of a register whose rows are active or inactive: active rows (Ativo) and/or inactive rows
''' (Inativo); with both, neither or Todos_Ativo_Inativo the search reads every row. Also the rows read per page and
''' whether the text is searched only at the start of the name.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Ativo_Inativo
    Inherits Classe_Configuracoes_Filtros

    Public Sub New(Conexao As String, Caminho_ArqID As String, Filial As Integer, Usuario As Integer, Tela As String, Campos As String, Carregar As Boolean)
        MyBase.New(Conexao, Caminho_ArqID, Filial, Usuario, Tela, Campos, Carregar)
    End Sub

    Public Property Ativo As Boolean
        Get
            Return Valor_Campo_Tipado("Ativo", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Ativo") = value
        End Set
    End Property

    Public Property Inativo As Boolean
        Get
            Return Valor_Campo_Tipado("Inativo", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Inativo") = value
        End Set
    End Property

    Public Property Todos_Ativo_Inativo As Boolean
        Get
            Return Valor_Campo_Tipado("Todos_Ativo_Inativo", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Todos_Ativo_Inativo") = value
        End Set
    End Property

    ''' <summary>Rows read per page of the search (0: the screen's own).</summary>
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

    ''' <summary>Only the active or only the inactive rows are asked for (Inativo says which).</summary>
    Public ReadOnly Property Filtra_Ativo_Inativo As Boolean
        Get
            Return Not Todos_Ativo_Inativo AndAlso Ativo <> Inativo
        End Get
    End Property

End Class
