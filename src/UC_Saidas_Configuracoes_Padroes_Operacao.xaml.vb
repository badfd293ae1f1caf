''' <summary>
''' Declares this user control's code-behind class with no members of its own.
''' </summary>
Public Class UC_Saidas_Configuracoes_Padroes_Operacao

End Class
