Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Frete_Estado.
''' </summary>
Public Class Frete_Estado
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

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

End Class
