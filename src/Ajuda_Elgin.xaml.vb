''' <summary>
''' Declares no base type or members here; Tela_Configuracao_Balanca opens it beside B_Ajuda_Elgin.
''' </summary>
Public Class Ajuda_Elgin

End Class
