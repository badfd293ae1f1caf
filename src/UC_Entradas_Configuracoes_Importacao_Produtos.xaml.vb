' Declares this class with no members or event handlers of its own.
Imports S9_ByVal
Imports S9_Visao

Public Class UC_Entradas_Configuracoes_Importacao_Produtos
End Class
