Namespace Excecoes.Validacao

    ''' <summary>
    ''' Valor is already used by another record of the same table (Objeto_Anterior).
    ''' </summary>
    Public Class Valor_Ja_Usado_No_Registro
        Inherits Exception

        Public ReadOnly Property Objeto_Anterior As Object
        Public ReadOnly Property Valor As Object

        Public Sub New(Objeto_Anterior As Object, Valor As Object, Optional Mensagem As String = "")
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "O valor '" & Convert.ToString(Valor) & "' já está sendo usado em outro registro.", Mensagem))
            Me.Objeto_Anterior = Objeto_Anterior
            Me.Valor = Valor
        End Sub

    End Class

End Namespace
