Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the employee search: sellers and/or technicians, active/inactive, branch, records
''' per page, and employees left out of the search (Ordens_Desconsiderar).
''' </summary>
Public Class Classe_Configuracoes_Filtros_Funcionarios
    Inherits Classe_Configuracoes_Filtros_Ativo_Inativo

    Public Const Nome_Tela_Padrao As String = "Busca_Funcionarios"

    ''' <summary>Employees (Ordem) the search never lists.</summary>
    Public ReadOnly Property Ordens_Desconsiderar As New List(Of Integer)

    ''' <summary>The branch whose employees are listed (none: all).</summary>
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The branch whose employees are listed, as the add-employees screen names it.</summary>
    Public ReadOnly Property Detalhe_Filiais As Detalhes_Sub_Tabela(Of Filiais)
        Get
            Return Detalhe_Filial
        End Get
    End Property

    ''' <summary>
    ''' Filtrar: the filters start from those the user stored for the employee search; otherwise
    ''' from the defaults, for this search only.
    ''' </summary>
    Public Sub New(Filtrar As Boolean)
        Me.New(Nome_Tela_Padrao, Filtrar)
    End Sub

    Public Sub New(Nome_Tela As String, Optional Carregar As Boolean = True)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela, "", Carregar)
    End Sub

    ''' <summary>Only sellers (with Tecnico: sellers or technicians).</summary>
    Public Property Vendedor As Boolean
        Get
            Return Valor_Campo_Tipado("Vendedor", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Vendedor") = value
        End Set
    End Property

    ''' <summary>Only technicians (with Vendedor: sellers or technicians).</summary>
    Public Property Tecnico As Boolean
        Get
            Return Valor_Campo_Tipado("Tecnico", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tecnico") = value
        End Set
    End Property

    ''' <summary>Only employees who are both seller and technician.</summary>
    Public Property Vendedor_Tecnico As Boolean
        Get
            Return Valor_Campo_Tipado("Vendedor_Tecnico", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Vendedor_Tecnico") = value
        End Set
    End Property

    ''' <summary>Every employee, seller, technician or neither.</summary>
    Public Property Todos_Vendedor_Tecnico As Boolean
        Get
            Return Valor_Campo_Tipado("Todos_Vendedor_Tecnico", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Todos_Vendedor_Tecnico") = value
        End Set
    End Property

    ''' <summary>Back to the default filters: every active employee of every branch.</summary>
    Public Sub Limpar_Propriedades()
        Vendedor = False
        Tecnico = False
        Vendedor_Tecnico = False
        Todos_Vendedor_Tecnico = True
        Ativo = True
        Inativo = False
        Todos_Ativo_Inativo = False
        Registros_Pagina = 0
        Buscar_Apenas_Pelo_Inicio = False
        Detalhe_Filial.Inicializar()
    End Sub

End Class
