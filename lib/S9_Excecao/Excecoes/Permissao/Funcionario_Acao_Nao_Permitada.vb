Namespace Excecoes.Permissao

    ''' <summary>
    ''' The current employee may not do what was asked with the field or option Campo.
    ''' </summary>
    Public Class Funcionario_Acao_Nao_Permitada
        Inherits Exception

        Public ReadOnly Property Campo As String

        Public Sub New(Campo As String, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "O funcionário não tem permissão para esta ação (" & Campo & ").", Mensagem))
            Me.Campo = Campo
        End Sub

    End Class

End Namespace
