''' <summary>
''' The result of an action a controller runs for a screen (Classe_Movimento.Seleciona_Linha):
''' whether it was done.
''' </summary>
Public Class Resultado_Acao

    Public Sub New(Resultado As Boolean)
        Me.Resultado = Resultado
    End Sub

    Public ReadOnly Property Resultado As Boolean

End Class
