Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento_Ordem_Servico.
''' </summary>
Public Class Movimento_Ordem_Servico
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

    Private _Detalhe_1 As String
    Public Property Detalhe_1 As String
        Get
            Return _Detalhe_1
        End Get
        Set(value As String)
            SetProperty(_Detalhe_1, value)
        End Set
    End Property

    Private _Detalhe_2 As String
    Public Property Detalhe_2 As String
        Get
            Return _Detalhe_2
        End Get
        Set(value As String)
            SetProperty(_Detalhe_2, value)
        End Set
    End Property

    Private _Detalhe_3 As String
    Public Property Detalhe_3 As String
        Get
            Return _Detalhe_3
        End Get
        Set(value As String)
            SetProperty(_Detalhe_3, value)
        End Set
    End Property

    Private _Detalhe_4 As String
    Public Property Detalhe_4 As String
        Get
            Return _Detalhe_4
        End Get
        Set(value As String)
            SetProperty(_Detalhe_4, value)
        End Set
    End Property

    Private _Detalhe_5 As String
    Public Property Detalhe_5 As String
        Get
            Return _Detalhe_5
        End Get
        Set(value As String)
            SetProperty(_Detalhe_5, value)
        End Set
    End Property

    Private _Detalhe_6 As String
    Public Property Detalhe_6 As String
        Get
            Return _Detalhe_6
        End Get
        Set(value As String)
            SetProperty(_Detalhe_6, value)
        End Set
    End Property

    Private _Detalhe_7 As String
    Public Property Detalhe_7 As String
        Get
            Return _Detalhe_7
        End Get
        Set(value As String)
            SetProperty(_Detalhe_7, value)
        End Set
    End Property

    Private _Detalhe_8 As String
    Public Property Detalhe_8 As String
        Get
            Return _Detalhe_8
        End Get
        Set(value As String)
            SetProperty(_Detalhe_8, value)
        End Set
    End Property

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

End Class
