''' <summary>
''' Uma imagem da biblioteca de recursos: o caminho (pack URI) que as telas passam como ícone.
''' </summary>
Public Class Imagem_Recurso

    Public Sub New(Caminho As String)
        Me.Caminho = Caminho
    End Sub

    Public ReadOnly Property Caminho As String

    Public Overrides Function ToString() As String
        Return Caminho
    End Function

End Class
