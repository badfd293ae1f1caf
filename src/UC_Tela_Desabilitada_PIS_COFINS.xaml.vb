' An empty code-behind class, so the control adds no code of its own.
Imports S9_Classe_Dados
Imports System.Windows

Public Class UC_Tela_Desabilitada_PIS_COFINS
End Class
