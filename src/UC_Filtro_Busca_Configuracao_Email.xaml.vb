''' <summary>
''' Declares the class without members, so it adds no behavior.
''' </summary>
Public Class UC_Filtro_Busca_Configuracao_Email

End Class
