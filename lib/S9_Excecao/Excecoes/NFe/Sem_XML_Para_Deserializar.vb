Namespace Excecoes.NFe

    Public Class Sem_XML_Para_Deserializar
        Inherits Exception

        Public Sub New()
            MyBase.New("Não há XML para ler.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
