''' <summary>A column that only shows its value as text.</summary>
Public Class JaltaRioDataGridColuna_TextBlock
    Inherits JaltaRioDataGridColumn

    Public Sub New()
        IsReadOnly = True
    End Sub

End Class
