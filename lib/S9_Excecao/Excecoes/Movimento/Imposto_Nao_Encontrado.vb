Namespace Excecoes.Movimento

    Public Class Imposto_Nao_Encontrado
        Inherits Exception

        Public Sub New()
            MyBase.New("Imposto não encontrado.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
