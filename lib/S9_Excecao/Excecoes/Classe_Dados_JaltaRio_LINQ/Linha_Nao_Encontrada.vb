Namespace Excecoes.Classe_Dados_JaltaRio_LINQ

    Public Class Linha_Nao_Encontrada
        Inherits Exception

        Public Sub New()
            MyBase.New("O registro não foi encontrado.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
