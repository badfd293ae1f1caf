''' <summary>
''' Shown over a search list while the search found no rows.
''' </summary>
Public Class Tela_Sem_Registro

End Class
