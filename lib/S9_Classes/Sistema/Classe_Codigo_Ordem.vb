''' <summary>
''' A row of another table reduced to what a list or a kept choice needs: its code, its key (Ordem), its name and
''' whether the user may choose it.
''' </summary>
Public Class Classe_Codigo_Ordem
    Public Property Codigo As String
    Public Property Ordem As Integer
    Public Property Nome As String
    Public Property Permitido As Boolean
End Class
