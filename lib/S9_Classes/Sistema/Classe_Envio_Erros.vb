Imports System.Threading.Tasks

''' <summary>
''' STAND-IN for the sending of an error of the program, with a picture of the screen, to the support of the program's
''' maker (Dialogo_Envio_Erro), a service outside this program whose address no file or setting of it holds: it is not
''' reached, so every sending fails with a message and nothing is sent.
''' </summary>
Public Class Classe_Envio_Erros

    ''' <summary>Raised when a sending ends, with the error it ended with: no sending starts, so it is never raised.</summary>
    Public Event Processo_Envio_Email_Concluido(Excecao As Exception)

    ''' <summary>The text of the error, shown in the dialog's details and copied from there.</summary>
    Public Property Mensagens_Erro As String

    ''' <summary>Sends the error with the picture of the screen (unless Nao_Enviar_Imagens): nothing is sent.</summary>
    Public Sub ModuleError(Origem As Object, Excecao As Object, Mensagem As String, Detalhes As Object, Imagem As Object,
                           Optional Opcao As Object = Nothing, Optional Nao_Enviar_Imagens As Boolean = False)
        Throw New Exception(Mensagem_Falha)
    End Sub

    ''' <summary>Sends the errors with the picture: nothing is sent.</summary>
    Public Function Envia_Erros(Erros As Object, Foto As Object) As Task
        Throw New Exception(Mensagem_Falha)
    End Function

    Private Const Mensagem_Falha As String = "Não foi possível comunicar com o serviço de envio de erros. O erro não foi enviado."

End Class
