Partial Public Class Tela_Digita_Grade

End Class
