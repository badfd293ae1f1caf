Namespace Excecoes

    ''' <summary>
    ''' A row could not be deleted because other rows refer to it.
    ''' </summary>
    Public Class Falha_Exclusao
        Inherits Exception

        Public Const Frase_Geral As String = "Este registro não pode ser apagado, pois está sendo utilizado em outros cadastros ou movimentos."

        Public Sub New(Mensagem As String, Excecao_Interna As Exception)
            MyBase.New(Mensagem, Excecao_Interna)
        End Sub

        ''' <summary>The message shown to the user, without the database detail.</summary>
        Public ReadOnly Property Mensagem_Geral As String
            Get
                Return Frase_Geral
            End Get
        End Property

    End Class

End Namespace
