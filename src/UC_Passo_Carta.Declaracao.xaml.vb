Imports S9_Classes
Imports S9_Funcoes

Partial Public Class UC_Passo_Carta

End Class
