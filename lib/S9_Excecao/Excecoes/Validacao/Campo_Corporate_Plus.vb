Namespace Excecoes.Validacao

    ''' <summary>
    ''' A field was filled with an option that only the Corporate Plus edition offers.
    ''' </summary>
    Public Class Campo_Corporate_Plus
        Inherits Exception

        Public ReadOnly Property Nome_Campo As String

        Public Sub New(Nome_Campo As String)
            Me.New(Nome_Campo, "A opção '" & Nome_Campo & "' está disponível apenas na versão Corporate Plus.")
        End Sub

        Public Sub New(Nome_Campo As String, Mensagem As String)
            MyBase.New(Mensagem)
            Me.Nome_Campo = Nome_Campo
        End Sub

    End Class

End Namespace
