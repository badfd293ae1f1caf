Partial Public Class Ajuda_Leitura_Cheque
End Class
