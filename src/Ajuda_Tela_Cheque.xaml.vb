Partial Public Class Ajuda_Tela_Cheque
End Class
