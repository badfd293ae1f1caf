Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Meta_Funcionarios: the sales goal (Meta, in money) of one employee
''' (Ordem_Funcionario, with its Codigo and Apelido) within a sales goal (Ordem_Meta, Meta_Venda).
''' </summary>
Public Class View_Meta_Funcionarios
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

    Private _Ordem_Meta As Integer
    Public Property Ordem_Meta As Integer
        Get
            Return _Ordem_Meta
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Meta, value)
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Apelido As String
    Public Property Apelido As String
        Get
            Return _Apelido
        End Get
        Set(value As String)
            SetProperty(_Apelido, value)
        End Set
    End Property

    Private _Meta As Decimal
    Public Property Meta As Decimal
        Get
            Return _Meta
        End Get
        Set(value As Decimal)
            SetProperty(_Meta, value)
        End Set
    End Property

End Class
