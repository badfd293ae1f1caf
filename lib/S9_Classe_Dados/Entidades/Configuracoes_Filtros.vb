Imports JaltaRio_Classe_Dados

''' <summary>
''' One stored setting of a screen: the value of a field for a branch and a user.
''' </summary>
Public Class Configuracoes_Filtros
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

    Private _Filial As Integer
    Public Property Filial As Integer
        Get
            Return _Filial
        End Get
        Set(value As Integer)
            SetProperty(_Filial, value)
        End Set
    End Property

    Private _Usuario As Integer
    Public Property Usuario As Integer
        Get
            Return _Usuario
        End Get
        Set(value As Integer)
            SetProperty(_Usuario, value)
        End Set
    End Property

    Private _Tela As String
    Public Property Tela As String
        Get
            Return _Tela
        End Get
        Set(value As String)
            SetProperty(_Tela, value)
        End Set
    End Property

    Private _Campo As String
    Public Property Campo As String
        Get
            Return _Campo
        End Get
        Set(value As String)
            SetProperty(_Campo, value)
        End Set
    End Property

    Private _Valor As String
    Public Property Valor As String
        Get
            Return _Valor
        End Get
        Set(value As String)
            SetProperty(_Valor, value)
        End Set
    End Property

End Class
