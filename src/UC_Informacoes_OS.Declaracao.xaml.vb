Partial Public Class UC_Informacoes_OS

End Class
