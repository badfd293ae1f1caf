''' <summary>Why an action was not done (the message shown to the user); an action done returns none.</summary>
Public Class JaltaRioStatus

    Public Sub New(Mensagem As String)
        Me.Mensagem = Mensagem
    End Sub

    Public ReadOnly Property Mensagem As String

End Class
