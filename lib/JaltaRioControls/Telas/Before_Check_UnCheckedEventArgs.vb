''' <summary>Raised before a check box or radio button changes: Cancelar keeps its former state.</summary>
Public Class Before_Check_UnCheckedEventArgs
    Inherits RoutedEventArgs

    Public Property Cancelar As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object)
        MyBase.New(Evento, Origem)
    End Sub

End Class
