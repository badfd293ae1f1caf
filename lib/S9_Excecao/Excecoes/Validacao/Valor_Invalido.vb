Namespace Excecoes.Validacao

    ''' <summary>
    ''' The value of the field Campo is not accepted; Valores_Referencia holds the values it was
    ''' checked against (e.g. today's date for an expired batch).
    ''' </summary>
    Public Class Valor_Invalido
        Inherits Exception

        Public ReadOnly Property Campo As String
        Public ReadOnly Property Valor As Object
        Public ReadOnly Property Valores_Referencia As Object()

        Public Sub New(Campo As String, Valor As Object, Valores_Referencia As Object(), Mensagem As String)
            MyBase.New(Mensagem)
            Me.Campo = Campo
            Me.Valor = Valor
            Me.Valores_Referencia = Valores_Referencia
        End Sub

    End Class

End Namespace
