Namespace Excecoes.Usuario

    Public Class Usuario_Sem_Permissao
        Inherits Exception

        Public Sub New()
            MyBase.New("O usuário não tem permissão.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
