''' <summary>
''' One choice of a list shown by its text (Detalhe) whose value (Ordem) is what the screen keeps, as the simplified
''' selling-price calculation lists its price tables (by Ordem) and the amounts to round to.
''' </summary>
Public Class Opcao_Ordem_Detalhe(Of T)

    Public ReadOnly Property Ordem As T
    Public ReadOnly Property Detalhe As String

    Public Sub New(Ordem As T, Detalhe As String)
        Me.Ordem = Ordem
        Me.Detalhe = Detalhe
    End Sub

    Public Overrides Function ToString() As String
        Return Detalhe
    End Function

End Class
