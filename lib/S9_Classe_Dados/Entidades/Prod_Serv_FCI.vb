Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_FCI.
''' </summary>
Public Class Prod_Serv_FCI
    Inherits Prod_Serv_FCIBase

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
