Namespace Excecoes.Gerais

    Public Class Licensa_InvalidaException
        Inherits Exception

        Public Sub New()
            MyBase.New("A licença do sistema é inválida.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
