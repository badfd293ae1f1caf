Namespace Excecoes.Permissao

    Public Class Relatorio_Exclusivo_Corporate
        Inherits Exception

        Public Sub New()
            MyBase.New("Este relatório é exclusivo da versão Corporate.")
        End Sub

        Public Sub New(Mensagem As String)
            MyBase.New(Mensagem)
        End Sub

    End Class

End Namespace
