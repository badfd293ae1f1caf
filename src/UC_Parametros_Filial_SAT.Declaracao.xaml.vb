Partial Public Class UC_Parametros_Filial_SAT

End Class
