''' <summary>Raised when the user sorts a grid by a column: the column and the member path it sorts by.</summary>
Public Class Alterou_OrdenacaoEventArgs
    Inherits RoutedEventArgs

    Public Property Coluna As Object
    Public Property SortMemberPath As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object, Coluna As Object, SortMemberPath As String)
        MyBase.New(Evento, Origem)
        Me.Coluna = Coluna
        Me.SortMemberPath = SortMemberPath
    End Sub

End Class
