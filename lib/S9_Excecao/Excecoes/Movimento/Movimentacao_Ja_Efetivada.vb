Namespace Excecoes.Movimento

    Public Class Movimentacao_Ja_Efetivada
        Inherits Exception

        Public Sub New()
            MyBase.New("A movimentação já foi efetivada.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
