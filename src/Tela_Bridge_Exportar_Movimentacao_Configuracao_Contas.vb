''' <summary>
''' Declares the type only, with no fields, members or handlers of its own.
''' </summary>
Public Class Tela_Bridge_Exportar_Movimentacao_Configuracao_Contas

End Class
