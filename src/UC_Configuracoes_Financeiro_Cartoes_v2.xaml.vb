''' <summary>
''' Declares an empty class body, adding no fields, handlers or methods.
''' </summary>
Public Class UC_Configuracoes_Financeiro_Cartoes_v2

End Class
