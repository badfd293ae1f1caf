Namespace Excecoes.Usuario

    Public Class Alterar_Email_Item_Sem_Permissao
        Inherits Usuario_Sem_Permissao

        Public Sub New()
            MyBase.New("O usuário não tem permissão para alterar o e-mail deste item.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
