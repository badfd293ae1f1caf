Namespace Excecoes.Validacao

    ''' <summary>
    ''' A value is below Minimo or above Maximo for the field Campo.
    ''' </summary>
    Public Class Valor_Fora_Limites
        Inherits Exception

        Public ReadOnly Property Campo As String
        Public ReadOnly Property Minimo As Object
        Public ReadOnly Property Maximo As Object

        Public Sub New(Campo As String, Minimo As Object, Maximo As Object, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "O campo '" & Campo & "' deve estar entre " & Convert.ToString(Minimo) & " e " & Convert.ToString(Maximo) & ".", Mensagem))
            Me.Campo = Campo
            Me.Minimo = Minimo
            Me.Maximo = Maximo
        End Sub

    End Class

End Namespace
