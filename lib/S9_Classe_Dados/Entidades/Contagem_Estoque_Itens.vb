Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Contagem_Estoque_Itens: a product (with its grid colour and size or edition) of a stock count
''' (Ordem_Contagem_Estoque): the stock it had when the count started (Qtde_Existente), the quantity counted (Qtde_Digitada,
''' empty while not typed), their difference, whether it is corrected, and who changed it last and when.
''' </summary>
Public Class Contagem_Estoque_Itens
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

    Private _Ordem_Contagem_Estoque As Integer
    Public Property Ordem_Contagem_Estoque As Integer
        Get
            Return _Ordem_Contagem_Estoque
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Contagem_Estoque, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer?
    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Ordem_Cor As Integer
    Public Property Ordem_Cor As Integer
        Get
            Return _Ordem_Cor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cor, value)
        End Set
    End Property

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
        End Set
    End Property

    Private _Ordem_Edicao As Integer
    Public Property Ordem_Edicao As Integer
        Get
            Return _Ordem_Edicao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Edicao, value)
        End Set
    End Property

    Private _Qtde_Existente As Decimal
    Public Property Qtde_Existente As Decimal
        Get
            Return _Qtde_Existente
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Existente, value)
        End Set
    End Property

    Private _Qtde_Digitada As Decimal?
    Public Property Qtde_Digitada As Decimal?
        Get
            Return _Qtde_Digitada
        End Get
        Set(value As Decimal?)
            SetProperty(_Qtde_Digitada, value)
        End Set
    End Property

    Private _Diferenca As Decimal
    Public Property Diferenca As Decimal
        Get
            Return _Diferenca
        End Get
        Set(value As Decimal)
            SetProperty(_Diferenca, value)
        End Set
    End Property

    Private _Corrigir As Boolean?
    Public Property Corrigir As Boolean?
        Get
            Return _Corrigir
        End Get
        Set(value As Boolean?)
            SetProperty(_Corrigir, value)
        End Set
    End Property

    Private _Data_Alteracao As Date?
    Public Property Data_Alteracao As Date?
        Get
            Return _Data_Alteracao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Alteracao, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Alteracao As Integer
    Public Property Ordem_Funcionario_Alteracao As Integer
        Get
            Return _Ordem_Funcionario_Alteracao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Alteracao, value)
        End Set
    End Property

End Class
