#Region "Imports"
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes

#End Region

Partial Public Class UC_Cli_For_Altera_Vendedor

End Class
