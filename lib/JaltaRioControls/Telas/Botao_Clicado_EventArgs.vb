''' <summary>Raised when the button of a grid's button column is clicked: the row's item, the column and the button.</summary>
Public Class Botao_Clicado_EventArgs
    Inherits RoutedEventArgs

    Public Property Item As Object
    Public Property Coluna As Object
    Public Property Botao As Object

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object, Item As Object, Coluna As Object, Botao As Object)
        MyBase.New(Evento, Origem)
        Me.Item = Item
        Me.Coluna = Coluna
        Me.Botao = Botao
    End Sub

End Class
