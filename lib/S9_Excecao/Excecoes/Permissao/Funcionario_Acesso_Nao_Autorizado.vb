Namespace Excecoes.Permissao

    Public Class Funcionario_Acesso_Nao_Autorizado
        Inherits Exception

        Public Sub New()
            MyBase.New("O funcionário não tem acesso autorizado.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
