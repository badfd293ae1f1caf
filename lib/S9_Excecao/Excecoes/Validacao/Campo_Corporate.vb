Namespace Excecoes.Validacao

    ''' <summary>
    ''' A field was filled with an option that only the Corporate edition offers.
    ''' </summary>
    Public Class Campo_Corporate
        Inherits Exception

        Public ReadOnly Property Nome_Campo As String

        Public ReadOnly Property Controle As Object

        Public ReadOnly Property Controle_TextBox As Object
            Get
                Return Controle
            End Get
        End Property

        Public Sub New(Nome_Campo As String)
            Me.New(Nome_Campo, "A opção '" & Nome_Campo & "' está disponível apenas na versão Corporate.")
        End Sub

        Public Sub New(Nome_Campo As String, Mensagem As String, Optional Controle As Object = Nothing)
            MyBase.New(Mensagem)
            Me.Nome_Campo = Nome_Campo
            Me.Controle = Controle
        End Sub

    End Class

End Namespace
