Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the stock count search (Contagem_Estoque_Detalhe): a count as the search lists it.
''' </summary>
Public Class Contagem_Estoque_Detalhe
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

    Private _Numero As Integer
    Public Property Numero As Integer
        Get
            Return _Numero
        End Get
        Set(value As Integer)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Tipo_Produtos As String
    Public Property Tipo_Produtos As String
        Get
            Return _Tipo_Produtos
        End Get
        Set(value As String)
            SetProperty(_Tipo_Produtos, value)
        End Set
    End Property

End Class
