''' <summary>The result of sending the sales pending in the offline database to the main one: what could not be done.</summary>
Public Class Retorno_Sincronizacao

    ''' <summary>A message of the sync, with its code.</summary>
    Public Class Mensagem_Sincronizacao
        Public Sub New(Mensagem As String, CodigoMensagem As E_CodMensagem_Sincronizar)
            Me.Mensagem = Mensagem
            Me.CodigoMensagem = CodigoMensagem
        End Sub
        Public ReadOnly Property Mensagem As String
        Public ReadOnly Property CodigoMensagem As E_CodMensagem_Sincronizar
    End Class

    Public ReadOnly Property Mensagens As New List(Of Mensagem_Sincronizacao)

End Class
