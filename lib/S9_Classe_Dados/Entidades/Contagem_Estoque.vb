''' <summary>
''' Row of the table Contagem_Estoque: a stock count (its number, description, situation - started or concluded - and
''' the kind of products it counts) of a branch, made by an employee, and the classification of the products it
''' counts (class ... supplier: 0, any); its items are Contagem_Estoque_Itens.
''' </summary>
Public Class Contagem_Estoque
    Inherits Contagem_Estoque_Detalhe

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Data_Criacao As Date?
    Public Property Data_Criacao As Date?
        Get
            Return _Data_Criacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Criacao, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Criacao As Integer
    Public Property Ordem_Funcionario_Criacao As Integer
        Get
            Return _Ordem_Funcionario_Criacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Criacao, value)
        End Set
    End Property

    Private _Data_Conclusao As Date?
    Public Property Data_Conclusao As Date?
        Get
            Return _Data_Conclusao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Conclusao, value)
        End Set
    End Property

    Private _Ordem_Classe As Integer
    Public Property Ordem_Classe As Integer
        Get
            Return _Ordem_Classe
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe, value)
        End Set
    End Property

    Private _Ordem_Subclasse As Integer
    Public Property Ordem_Subclasse As Integer
        Get
            Return _Ordem_Subclasse
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Subclasse, value)
        End Set
    End Property

    Private _Ordem_Grupo As Integer
    Public Property Ordem_Grupo As Integer
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
        End Set
    End Property

    Private _Ordem_Familia As Integer
    Public Property Ordem_Familia As Integer
        Get
            Return _Ordem_Familia
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Familia, value)
        End Set
    End Property

    Private _Ordem_Fabricante As Integer
    Public Property Ordem_Fabricante As Integer
        Get
            Return _Ordem_Fabricante
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fabricante, value)
        End Set
    End Property

    Private _Ordem_Pesquisa1 As Integer
    Public Property Ordem_Pesquisa1 As Integer
        Get
            Return _Ordem_Pesquisa1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa1, value)
        End Set
    End Property

    Private _Ordem_Pesquisa2 As Integer
    Public Property Ordem_Pesquisa2 As Integer
        Get
            Return _Ordem_Pesquisa2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa2, value)
        End Set
    End Property

    Private _Ordem_Pesquisa3 As Integer
    Public Property Ordem_Pesquisa3 As Integer
        Get
            Return _Ordem_Pesquisa3
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pesquisa3, value)
        End Set
    End Property

    Private _Ordem_Localizacao As Integer
    Public Property Ordem_Localizacao As Integer
        Get
            Return _Ordem_Localizacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Localizacao, value)
        End Set
    End Property

    Private _Ordem_Fornecedor As Integer
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property


End Class
