Namespace Excecoes.Classe_Dados_JaltaRio_LINQ

    ''' <summary>
    ''' The database could not be reached. Detalhes carries extra text for the log (may be empty).
    ''' </summary>
    Public Class Falha_Conexao
        Inherits Exception

        Public ReadOnly Property Detalhes As String

        Public Sub New(Mensagem As String, Excecao_Interna As Exception, Detalhes As String)
            MyBase.New(Mensagem, Excecao_Interna)
            Me.Detalhes = Detalhes
        End Sub

    End Class

End Namespace
