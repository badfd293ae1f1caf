Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cli_For_Fotos: the photo of a customer/supplier (Foto: JPEG as base 64 text).
''' </summary>
Public Class Cli_For_Fotos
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

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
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
