''' <summary>
''' A column of the rows of a report: the field of the row it shows (Campo, "A.B" reads B of the
''' row's A), its caption, its format and whether the report totals it (per group and at the end).
''' </summary>
Public Class Coluna_Relatorio

    Public Property Campo As String
    Public Property Titulo As String
    Public Property Formato As String
    Public Property Somar As Boolean

End Class
