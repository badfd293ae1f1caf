Namespace Excecoes.Validacao

    Public Class Mensagem
        Inherits Exception

        Public Sub New()
            MyBase.New("Verifique os dados informados.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
