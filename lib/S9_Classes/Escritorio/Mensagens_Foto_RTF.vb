Imports S9_Classe_Dados

''' <summary>
''' A message as the messages screen lists it: the message with its text (RTF) and the sender's photo, and whether
''' the user's copy of it was read.
''' </summary>
Public Class Mensagens_Foto_RTF
    Inherits View_Mensagens

    ''' <summary>Whether the user's copy of the message was read (a message he has no copy of counts as read).</summary>
    Public ReadOnly Property Lida As Boolean
        Get
            Dim Copia = Informacoes_Mensagem_Usuario_Logado
            Return Copia Is Nothing OrElse Copia.Lida
        End Get
    End Property

End Class
