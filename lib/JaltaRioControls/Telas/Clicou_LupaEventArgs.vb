''' <summary>Raised when the user clicks the magnifier (search) of a field or presses its search key.</summary>
Public Class Clicou_LupaEventArgs
    Inherits RoutedEventArgs

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object)
        MyBase.New(Evento, Origem)
    End Sub

End Class
