Partial Public Class Ajuda_Tela_Carne
End Class
