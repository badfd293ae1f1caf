''' <summary>A text column whose lines wrap inside the cell.</summary>
Public Class JaltaRioDataGridColuna_Multilinha
    Inherits JaltaRioDataGridColumn

    Public Sub New()
        TextWrapping = TextWrapping.Wrap
    End Sub

End Class
