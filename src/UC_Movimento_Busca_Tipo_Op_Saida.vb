''' <summary>
''' Declares the class without adding any members or behavior here.
''' </summary>
Public Class UC_Movimento_Busca_Tipo_Op_Saida

End Class
