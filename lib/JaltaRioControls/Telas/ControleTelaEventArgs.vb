''' <summary>
''' Passed by the header of a screen before it closes, docks, undocks, maximises or minimises: a handler sets
''' Cancelar to stop the action. NovoTamanho carries the new size when the screen is resized.
''' </summary>
Public Class ControleTelaEventArgs
    Inherits RoutedEventArgs

    Public Property Cancelar As Boolean = False
    Public Property NovoTamanho As Size

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object)
        MyBase.New(Evento, Origem)
    End Sub

End Class
