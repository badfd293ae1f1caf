Partial Public Class Tela_Bloqueio_CTP

End Class
