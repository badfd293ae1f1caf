''' <summary>An error to show (Exibir_Excecao), with the values that tell where it happened when Relatorio asks for them.</summary>
Public Class Excecao

    Public Property Excecao As Exception
    Public Property Relatorio As Boolean
    Public Property Propriedades As New List(Of KeyValuePair(Of String, Object))

End Class
