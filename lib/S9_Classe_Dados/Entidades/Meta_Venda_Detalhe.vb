Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Meta_Venda_Detalhe.
''' </summary>
Public Class Meta_Venda_Detalhe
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

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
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

    Private _Periodo_Fim As Date?
    Public Property Periodo_Fim As Date?
        Get
            Return _Periodo_Fim
        End Get
        Set(value As Date?)
            SetProperty(_Periodo_Fim, value)
        End Set
    End Property

    Private _Periodo_Inicio As Date?
    Public Property Periodo_Inicio As Date?
        Get
            Return _Periodo_Inicio
        End Get
        Set(value As Date?)
            SetProperty(_Periodo_Inicio, value)
        End Set
    End Property

End Class
