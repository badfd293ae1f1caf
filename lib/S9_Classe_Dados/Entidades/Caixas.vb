Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Caixas.
''' </summary>
Public Class Caixas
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Supervisor As Integer
    Public Property Ordem_Funcionario_Supervisor As Integer
        Get
            Return _Ordem_Funcionario_Supervisor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Supervisor, value)
        End Set
    End Property

    Private _Ordem_Caixa_Fechamento As Integer
    Public Property Ordem_Caixa_Fechamento As Integer
        Get
            Return _Ordem_Caixa_Fechamento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Caixa_Fechamento, value)
        End Set
    End Property

    Private _Ordem_Caixa_Sangria As Integer
    Public Property Ordem_Caixa_Sangria As Integer
        Get
            Return _Ordem_Caixa_Sangria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Caixa_Sangria, value)
        End Set
    End Property

    Private _Sangria_Valor_Alerta As Decimal
    Public Property Sangria_Valor_Alerta As Decimal
        Get
            Return _Sangria_Valor_Alerta
        End Get
        Set(value As Decimal)
            SetProperty(_Sangria_Valor_Alerta, value)
        End Set
    End Property

    Private _Sangria_Envia_Operador As Boolean
    Public Property Sangria_Envia_Operador As Boolean
        Get
            Return _Sangria_Envia_Operador
        End Get
        Set(value As Boolean)
            SetProperty(_Sangria_Envia_Operador, value)
        End Set
    End Property

    Private _Sangria_Envia_Supervisor As Boolean
    Public Property Sangria_Envia_Supervisor As Boolean
        Get
            Return _Sangria_Envia_Supervisor
        End Get
        Set(value As Boolean)
            SetProperty(_Sangria_Envia_Supervisor, value)
        End Set
    End Property

    Private _Sangria_Imprimir_Cupom As Boolean
    Public Property Sangria_Imprimir_Cupom As Boolean
        Get
            Return _Sangria_Imprimir_Cupom
        End Get
        Set(value As Boolean)
            SetProperty(_Sangria_Imprimir_Cupom, value)
        End Set
    End Property

End Class
