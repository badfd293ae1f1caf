Namespace Excecoes.Movimento

    Public Class Movimento_Checkout_Funcionario_Repetido_Exception
        Inherits Exception

        Public Sub New()
            MyBase.New("O funcionário já está no checkout deste movimento.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
