''' <summary>Item simples de lista: o valor guardado e o texto mostrado.</summary>
Public Class ComboItem
    Public Property Valor As Object
    Public Property Texto As String

    Public Overrides Function ToString() As String
        Return Texto
    End Function
End Class
