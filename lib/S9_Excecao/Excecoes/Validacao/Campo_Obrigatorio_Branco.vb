Namespace Excecoes.Validacao

    ''' <summary>
    ''' A required field was left blank. Nome_Campo names the field (the screens select the control
    ''' to mark by it); the control itself, when the thrower has it, travels in Control.
    ''' </summary>
    Public Class Campo_Obrigatorio_Branco
        Inherits ValidacaoException

        Public ReadOnly Property Nome_Campo As String

        ''' <summary>The control that holds the blank field, or Nothing.</summary>
        Public ReadOnly Property Control As Object

        Public ReadOnly Property Controle_TextBox As Object
            Get
                Return Control
            End Get
        End Property

        Public ReadOnly Property Obj As Object
            Get
                Return Control
            End Get
        End Property

        Public Sub New(Nome_Campo As String)
            Me.New(Nome_Campo, "O campo '" & Nome_Campo & "' deve ser preenchido.")
        End Sub

        Public Sub New(Nome_Campo As String, Mensagem As String, Optional Controle As Object = Nothing)
            MyBase.New(Mensagem)
            Me.Nome_Campo = Nome_Campo
            Me.Control = Controle
        End Sub

    End Class

End Namespace
