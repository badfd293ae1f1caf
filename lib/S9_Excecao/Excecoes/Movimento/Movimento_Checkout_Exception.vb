Namespace Excecoes.Movimento

    Public Class Movimento_Checkout_Exception
        Inherits Exception

        Public Sub New()
            MyBase.New("Não foi possível fazer o checkout do movimento.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
