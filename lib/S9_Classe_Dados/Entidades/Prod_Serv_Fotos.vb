Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Fotos: the picture (Foto, the image file in Base64) a product keeps in one of its
''' five places (Posicao 0, the main one, to 4).
''' </summary>
Public Class Prod_Serv_Fotos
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

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Posicao As Integer
    Public Property Posicao As Integer
        Get
            Return _Posicao
        End Get
        Set(value As Integer)
            SetProperty(_Posicao, value)
        End Set
    End Property

    Private _Foto As String
    Public Property Foto As String
        Get
            Return _Foto
        End Get
        Set(value As String)
            SetProperty(_Foto, value)
        End Set
    End Property

End Class
