''' <summary>The messages of a request to the SEFAZ (its refusal, failure or status), the first one not empty to show.</summary>
Public Class Retorno_SEFAZ

    Public ReadOnly Property Mensagens As New List(Of String)

    Public ReadOnly Property Pegar_Primeira_Mensagem_De_Erro_Ou_Status As String
        Get
            Return If(Mensagens.FirstOrDefault(Function(M) Not String.IsNullOrEmpty(M)), "")
        End Get
    End Property

End Class
