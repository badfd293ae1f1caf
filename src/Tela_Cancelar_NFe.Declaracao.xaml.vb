Imports S9_Classes

Partial Public Class Tela_Cancelar_NFe

End Class
