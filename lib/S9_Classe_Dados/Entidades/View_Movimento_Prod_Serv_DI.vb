Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv_DI.
''' </summary>
Public Class View_Movimento_Prod_Serv_DI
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

    Private _Numero_DI As String
    Public Property Numero_DI As String
        Get
            Return _Numero_DI
        End Get
        Set(value As String)
            SetProperty(_Numero_DI, value)
        End Set
    End Property

End Class
