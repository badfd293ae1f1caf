Namespace Excecoes.Movimento

    Public Class Produto_Bloqueado
        Inherits Exception

        Public Sub New()
            MyBase.New("O produto está bloqueado.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
