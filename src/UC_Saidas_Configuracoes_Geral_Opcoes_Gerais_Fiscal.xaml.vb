''' <summary>
''' Declares the class with no members or behaviour of its own.
''' </summary>
Public Class UC_Saidas_Configuracoes_Geral_Opcoes_Gerais_Fiscal

End Class
