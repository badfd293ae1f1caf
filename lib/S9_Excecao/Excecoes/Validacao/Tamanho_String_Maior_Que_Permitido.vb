Namespace Excecoes.Validacao

    ''' <summary>
    ''' The text of the field Campo is longer than Tamanho_Maximo characters.
    ''' </summary>
    Public Class Tamanho_String_Maior_Que_Permitido
        Inherits Exception

        Public ReadOnly Property Campo As String
        Public ReadOnly Property Tamanho_Maximo As Integer

        Public Sub New(Campo As String, Tamanho_Maximo As Integer, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "O campo '" & Campo & "' aceita no máximo " & Tamanho_Maximo & " caracteres.", Mensagem))
            Me.Campo = Campo
            Me.Tamanho_Maximo = Tamanho_Maximo
        End Sub

    End Class

End Namespace
