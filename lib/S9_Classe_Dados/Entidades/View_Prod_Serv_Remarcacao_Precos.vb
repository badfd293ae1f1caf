Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Prod_Serv_Remarcacao_Precos.
''' </summary>
Public Class View_Prod_Serv_Remarcacao_Precos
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

    Private _Codigo_Prod_Serv As String
    Public Property Codigo_Prod_Serv As String
        Get
            Return _Codigo_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Codigo_Prod_Serv, value)
        End Set
    End Property

    Private _Nome_Prod_Serv As String
    Public Property Nome_Prod_Serv As String
        Get
            Return _Nome_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_Nome_Prod_Serv, value)
        End Set
    End Property

    Private _Remarcar As String
    Public Property Remarcar As String
        Get
            Return _Remarcar
        End Get
        Set(value As String)
            SetProperty(_Remarcar, value)
        End Set
    End Property

End Class
