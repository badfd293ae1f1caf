Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Classe_Imposto.
''' </summary>
Public Class Classe_Imposto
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

End Class
