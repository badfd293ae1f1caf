Namespace Excecoes.Movimento

    Public Class Preco_Final_Invalido
        Inherits Exception

        Public Sub New()
            MyBase.New("O preço final é inválido.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
