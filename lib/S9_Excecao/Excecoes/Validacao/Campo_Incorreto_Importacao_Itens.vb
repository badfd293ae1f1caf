Namespace Excecoes.Validacao

    ''' <summary>
    ''' Informes holds the text shown to the user: the list of what stopped the operation.
    ''' </summary>
    Public Class Campo_Incorreto_Importacao_Itens
        Inherits Exception

        Public ReadOnly Property Informes As String

        Public Sub New(Informes As String)
            MyBase.New(Informes)
            Me.Informes = Informes
        End Sub

    End Class

End Namespace
