Namespace Excecoes.Classe_Dados_JaltaRio_LINQ

    Public Class Falha_Gravacao
        Inherits Exception

        Public Sub New()
            MyBase.New("Falha ao gravar os dados.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
