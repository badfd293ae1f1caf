Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco: a price table (Ordem, the table's) released to an
''' employee (Ordem_Funcionario); the two are its key.
''' </summary>
Public Class View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Remarcar_Preco As Boolean
    Public Property Remarcar_Preco As Boolean
        Get
            Return _Remarcar_Preco
        End Get
        Set(value As Boolean)
            SetProperty(_Remarcar_Preco, value)
        End Set
    End Property

    ''' <summary>The kind of price of the table, as its register names it (Atacado, Varejo, Ambos).</summary>
    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

End Class
