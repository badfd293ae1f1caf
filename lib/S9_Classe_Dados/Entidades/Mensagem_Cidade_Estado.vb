Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Mensagem_Cidade_Estado.
''' </summary>
Public Class Mensagem_Cidade_Estado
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

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Tipo_Exibicao As String
    Public Property Tipo_Exibicao As String
        Get
            Return _Tipo_Exibicao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Exibicao, value)
        End Set
    End Property

    Private _Mensagem As String
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

End Class
