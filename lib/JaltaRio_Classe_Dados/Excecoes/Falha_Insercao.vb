Namespace Excecoes

    ''' <summary>
    ''' Writing to the database failed. InnerException is the error of the data provider
    ''' (for Entity Framework: DbUpdateException, then UpdateException, then SqlException).
    ''' </summary>
    Public Class Falha_Insercao
        Inherits Exception

        Public Sub New(Mensagem As String, Excecao_Interna As Exception)
            MyBase.New(Mensagem, Excecao_Interna)
        End Sub

    End Class

End Namespace
