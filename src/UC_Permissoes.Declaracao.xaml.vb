Partial Public Class UC_Permissoes

End Class
