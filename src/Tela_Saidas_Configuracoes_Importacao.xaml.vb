''' <summary>
''' Code-behind for this window; it declares no members of its own.
''' </summary>
Public Class Tela_Saidas_Configuracoes_Importacao

End Class
