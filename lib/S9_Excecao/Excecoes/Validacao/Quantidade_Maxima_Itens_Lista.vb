Namespace Excecoes.Validacao

    ''' <summary>
    ''' The list of the field Nome_Campo already holds the most items it may (Maximo).
    ''' </summary>
    Public Class Quantidade_Maxima_Itens_Lista
        Inherits Exception

        Public ReadOnly Property Nome_Campo As String
        Public ReadOnly Property Maximo As Integer

        Public Sub New(Nome_Campo As String, Maximo As Integer, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "A lista '" & Nome_Campo & "' aceita no máximo " & Maximo & " itens.", Mensagem))
            Me.Nome_Campo = Nome_Campo
            Me.Maximo = Maximo
        End Sub

    End Class

End Namespace
