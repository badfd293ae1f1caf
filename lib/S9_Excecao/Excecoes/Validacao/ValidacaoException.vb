Namespace Excecoes.Validacao

    ''' <summary>
    ''' What the data typed fails to meet (a required field left blank, a field with a wrong value): the screens
    ''' catch it apart from the other errors.
    ''' </summary>
    Public Class ValidacaoException
        Inherits Exception

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
