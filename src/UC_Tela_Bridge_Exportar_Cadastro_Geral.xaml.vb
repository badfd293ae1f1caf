''' <summary>
''' Declares the type only, with no fields, members or handlers of its own.
''' </summary>
Public Class UC_Tela_Bridge_Exportar_Cadastro_Geral

End Class
