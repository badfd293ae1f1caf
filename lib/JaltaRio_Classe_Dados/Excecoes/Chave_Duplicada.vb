Namespace Excecoes

    ''' <summary>
    ''' Writing failed because a row with the same key (code) already exists. It is a
    ''' Falha_Insercao, so a handler of that type also sees it.
    ''' </summary>
    Public Class Chave_Duplicada
        Inherits Falha_Insercao

        Public Const Frase_Geral As String = "Já existe um registro gravado com este código."

        Public Sub New(Mensagem As String, Excecao_Interna As Exception)
            MyBase.New(Mensagem, Excecao_Interna)
        End Sub

        ''' <summary>The message shown next to the code field.</summary>
        Public ReadOnly Property Frase_Geral_Codigo As String
            Get
                Return Frase_Geral
            End Get
        End Property

    End Class

End Namespace
