Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Classe_Dados

Partial Public Class UC_NFe_Destinadas_Manifestacoes


End Class
