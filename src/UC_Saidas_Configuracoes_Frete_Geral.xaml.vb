''' <summary>
''' Code-behind for this control; it declares no members of its own.
''' </summary>
Public Class UC_Saidas_Configuracoes_Frete_Geral

End Class
