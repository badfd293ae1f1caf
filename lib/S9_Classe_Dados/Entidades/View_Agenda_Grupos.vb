Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Agenda_Grupos.
''' </summary>
Public Class View_Agenda_Grupos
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
