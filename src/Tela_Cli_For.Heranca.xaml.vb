#Region "Imports"


Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo

#End Region

Partial Public Class Tela_Cli_For
    Implements ITela_Edicao_Local

End Class
