Namespace Excecoes.Validacao

    ''' <summary>
    ''' A field holds a value that is not accepted. Nome_Campo names the field; the control to focus,
    ''' when the thrower has it, travels in Controle (also read as Parent and Controle_TextBox).
    ''' </summary>
    Public Class Campo_Incorreto
        Inherits ValidacaoException

        Public ReadOnly Property Nome_Campo As String

        Public ReadOnly Property Controle As Object

        Public ReadOnly Property Parent As Object
            Get
                Return Controle
            End Get
        End Property

        Public ReadOnly Property Controle_TextBox As Object
            Get
                Return Controle
            End Get
        End Property

        Public Sub New(Nome_Campo As String)
            Me.New(Nome_Campo, "O campo '" & Nome_Campo & "' está incorreto.")
        End Sub

        Public Sub New(Nome_Campo As String, Mensagem As String, Optional Controle As Object = Nothing)
            MyBase.New(If(String.IsNullOrEmpty(Mensagem), "O campo '" & Nome_Campo & "' está incorreto.", Mensagem))
            Me.Nome_Campo = Nome_Campo
            Me.Controle = Controle
        End Sub

    End Class

End Namespace
