Namespace Excecoes.Validacao

    ''' <summary>
    ''' A list that must hold at least one item is empty.
    ''' </summary>
    Public Class Lista_Esta_Vazia
        Inherits Exception

        Public ReadOnly Property Nome_Campo As String

        Public Sub New(Nome_Campo As String, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "A lista '" & Nome_Campo & "' está vazia.", Mensagem))
            Me.Nome_Campo = Nome_Campo
        End Sub

    End Class

End Namespace
