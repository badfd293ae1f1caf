''' <summary>The page a paged search reads (0 = all rows).</summary>
Public Class Paginacao

    Public Sub New(Pagina As Integer)
        Me.Pagina = Pagina
    End Sub

    Public Property Pagina As Integer

End Class
