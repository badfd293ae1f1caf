Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Edicao.
''' </summary>
Public Class View_Prod_Serv_Edicao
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

    Private _Codigo_Completo As String
    Public Property Codigo_Completo As String
        Get
            Return _Codigo_Completo
        End Get
        Set(value As String)
            SetProperty(_Codigo_Completo, value)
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

    Private _Codigo_Edicao_Completo As String
    Public Property Codigo_Edicao_Completo As String
        Get
            Return _Codigo_Edicao_Completo
        End Get
        Set(value As String)
            SetProperty(_Codigo_Edicao_Completo, value)
        End Set
    End Property

End Class
