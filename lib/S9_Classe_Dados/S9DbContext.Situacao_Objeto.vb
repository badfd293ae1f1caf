Imports System.Data.Entity

Partial Public Class S9DbContext

    ''' <summary>
    ''' Puts a row of this context in the state given (Deleted: deleted from the database by the next SaveChanges).
    ''' </summary>
    Public Sub Alterar_Situacao_Objeto(Objeto As Object, Situacao As EntityState)
        Entry(Objeto).State = Situacao
    End Sub

End Class
