''' <summary>Raised when the user presses the up arrow in a field: Handled stops the default handling.</summary>
Public Class Seta_CimaEventArgs
    Inherits RoutedEventArgs

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object)
        MyBase.New(Evento, Origem)
    End Sub

End Class
