''' <summary>
''' The rows of a report that share the value of its group field (Chave), in list order, with the
''' totals of its summed columns (by field).
''' </summary>
Public Class Grupo_Relatorio

    Public Property Chave As Object
    Public ReadOnly Property Linhas As New List(Of Object)
    Public Property Totais As Dictionary(Of String, Decimal)

End Class
