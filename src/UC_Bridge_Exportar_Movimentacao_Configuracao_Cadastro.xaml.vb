''' <summary>
''' Declares the type only, with no fields, members or handlers of its own.
''' </summary>
Public Class UC_Bridge_Exportar_Movimentacao_Configuracao_Cadastro

End Class
