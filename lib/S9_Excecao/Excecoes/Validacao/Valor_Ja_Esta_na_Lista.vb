Namespace Excecoes.Validacao

    ''' <summary>
    ''' The value given for the field Nome_Campo is already in the list.
    ''' </summary>
    Public Class Valor_Ja_Esta_na_Lista
        Inherits Exception

        Public ReadOnly Property Nome_Campo As String

        Public Sub New(Nome_Campo As String)
            Me.New(Nome_Campo, "O valor informado em '" & Nome_Campo & "' já está na lista.")
        End Sub

        Public Sub New(Nome_Campo As String, Mensagem As String)
            MyBase.New(Mensagem)
            Me.Nome_Campo = Nome_Campo
        End Sub

    End Class

End Namespace
