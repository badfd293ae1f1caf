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

    Private _Ordem_Prod_Serv As Integer
    ''' <summary>The product (of the kind edition) the edition belongs to.</summary>
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Estoque_Inicial As Decimal
    ''' <summary>The initial stock typed for the edition in the editions screen, put into the stock when written (not stored).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Estoque_Inicial As Decimal
        Get
            Return _Estoque_Inicial
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Inicial, value)
        End Set
    End Property

End Class
