''' <summary>
''' Lists the reports a screen offers: its items are the list set as its DataContext.
''' </summary>
Public Class Tela_Relatorios
    Inherits ListBox

    Public Sub New()
        SetBinding(ItemsSourceProperty, New Binding())
    End Sub

End Class
