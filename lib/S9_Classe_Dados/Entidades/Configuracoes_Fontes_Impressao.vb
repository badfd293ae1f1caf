Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Fontes_Impressao.
''' </summary>
Public Class Configuracoes_Fontes_Impressao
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

    Private _Computador As String
    Public Property Computador As String
        Get
            Return _Computador
        End Get
        Set(value As String)
            SetProperty(_Computador, value)
        End Set
    End Property

    Private _Impressora As String
    Public Property Impressora As String
        Get
            Return _Impressora
        End Get
        Set(value As String)
            SetProperty(_Impressora, value)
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

End Class
