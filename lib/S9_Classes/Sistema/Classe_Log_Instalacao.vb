''' <summary>
''' STAND-IN for the e-mail of the installation log to the program's maker (what a screen did, from which branch), a
''' service outside this program whose address no file or setting of it holds: it is not reached, so every sending
''' fails with a message and nothing is sent.
''' </summary>
Public Class Classe_Log_Instalacao

    ''' <summary>Sends the entry Descricao of the branch Filial to the maker: nothing is sent.</summary>
    Public Shared Sub Enviar_Email(Descricao As String, Filial As Integer)
        Throw New Exception("Não foi possível comunicar com o serviço de log da instalação. O log não foi enviado.")
    End Sub

End Class
