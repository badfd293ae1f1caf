Namespace Excecoes.Movimento

    ''' <summary>
    ''' Changing the operation (or customer) of a movement failed; Lista_Erros holds one entry per
    ''' item or rule that stopped it, for the screen to list.
    ''' </summary>
    Public Class Troca_Operacao_Falhou
        Inherits Exception

        Public ReadOnly Property Lista_Erros As IList

        Public Sub New(Lista_Erros As IList, Optional Mensagem As String = "Não foi possível trocar a operação do movimento.")
            MyBase.New(Mensagem)
            Me.Lista_Erros = Lista_Erros
        End Sub

    End Class

End Namespace
