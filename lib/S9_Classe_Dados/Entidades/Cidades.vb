Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cidades.
''' </summary>
Public Class Cidades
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

    Private _Cidade As String
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
        End Set
    End Property

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

End Class
