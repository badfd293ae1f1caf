''' <summary>
''' One enum member as a combo item: the member itself (Valor), its stored code, its text and its
''' extra value.
''' </summary>
Public Class Enum_Combo

    Public Property Valor As Object
    Public Property Codigo As Object
    Public Property Nome As String
    Public Property Adicional As Object

    Public Sub New()
    End Sub

    Public Sub New(Valor As Object, Codigo As Object, Nome As String, Adicional As Object)
        Me.Valor = Valor
        Me.Codigo = Codigo
        Me.Nome = Nome
        Me.Adicional = Adicional
    End Sub

    Public Overrides Function ToString() As String
        Return Nome
    End Function

End Class
