Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Ordem_Servico_Detalhe.
''' </summary>
Public Class Movimento_Ordem_Servico_Detalhe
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Empresa As Integer
    Public Property Empresa As Integer
        Get
            Return _Empresa
        End Get
        Set(value As Integer)
            SetProperty(_Empresa, value)
        End Set
    End Property

    Private _Filial As Integer
    Public Property Filial As Integer
        Get
            Return _Filial
        End Get
        Set(value As Integer)
            SetProperty(_Filial, value)
        End Set
    End Property

End Class
