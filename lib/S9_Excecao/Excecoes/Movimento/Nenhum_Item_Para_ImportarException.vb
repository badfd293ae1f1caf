Namespace Excecoes.Movimento

    Public Class Nenhum_Item_Para_ImportarException
        Inherits Exception

        Public Sub New()
            MyBase.New("Nenhum item para importar.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
