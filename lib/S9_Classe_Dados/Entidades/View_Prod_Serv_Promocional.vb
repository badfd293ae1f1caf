Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Promocional.
''' </summary>
Public Class View_Prod_Serv_Promocional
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

    Private _Nome_Filial As String
    Public Property Nome_Filial As String
        Get
            Return _Nome_Filial
        End Get
        Set(value As String)
            SetProperty(_Nome_Filial, value)
        End Set
    End Property

    Private _Nome_Tabela As String
    Public Property Nome_Tabela As String
        Get
            Return _Nome_Tabela
        End Get
        Set(value As String)
            SetProperty(_Nome_Tabela, value)
        End Set
    End Property

End Class
