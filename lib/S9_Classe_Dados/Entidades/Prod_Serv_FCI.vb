Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_FCI.
''' </summary>
Public Class Prod_Serv_FCI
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

    Private _FCI As String
    Public Property FCI As String
        Get
            Return _FCI
        End Get
        Set(value As String)
            SetProperty(_FCI, value)
        End Set
    End Property

End Class
