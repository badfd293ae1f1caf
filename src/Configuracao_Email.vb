Namespace Configuracao_Email

    ''' <summary>
    ''' The e-mail server settings screen's field sizes, which its general panel's fields take as their maximum length.
    ''' </summary>
    Public Class Informacoes_de_campos
        Public Shared ReadOnly Property Configuracao_tamanho As Integer = 50
        Public Shared ReadOnly Property Servidor_SMTP_tamanho As Integer = 100
        Public Shared ReadOnly Property Nome_E_Mail_tamanho As Integer = 100
    End Class

End Namespace
