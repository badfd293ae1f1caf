Partial Public Class Ajuda_Somente_Renegociados
End Class
