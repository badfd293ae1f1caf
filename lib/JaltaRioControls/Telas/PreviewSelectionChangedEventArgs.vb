''' <summary>Raised by a grid before its selection changes: the new item, and Cancelar to keep the old one.</summary>
Public Class PreviewSelectionChangedEventArgs
    Inherits RoutedEventArgs

    Public Property Nova_Selecao As Object
    Public Property Cancelar As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object, Nova_Selecao As Object)
        MyBase.New(Evento, Origem)
        Me.Nova_Selecao = Nova_Selecao
    End Sub

End Class
