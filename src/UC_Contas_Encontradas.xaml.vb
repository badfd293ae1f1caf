Partial Public Class UC_Contas_Encontradas

End Class
