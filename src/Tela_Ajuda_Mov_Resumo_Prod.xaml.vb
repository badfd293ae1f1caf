''' <summary>
''' The summaries panel creates this help popup and shows it with Mostrar; it adds no members.
''' </summary>
Public Class Tela_Ajuda_Mov_Resumo_Prod

End Class
