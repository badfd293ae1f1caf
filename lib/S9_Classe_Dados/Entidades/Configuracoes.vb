Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes.
''' </summary>
Public Class Configuracoes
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

    Private _Configuracao_Bool1 As String
    Public Property Configuracao_Bool1 As String
        Get
            Return _Configuracao_Bool1
        End Get
        Set(value As String)
            SetProperty(_Configuracao_Bool1, value)
        End Set
    End Property

    Private _Funcao As String
    Public Property Funcao As String
        Get
            Return _Funcao
        End Get
        Set(value As String)
            SetProperty(_Funcao, value)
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
