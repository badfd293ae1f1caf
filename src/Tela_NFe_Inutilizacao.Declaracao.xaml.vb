Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Classe_Dados.Util

Partial Public Class Tela_NFe_Inutilizacao


End Class
