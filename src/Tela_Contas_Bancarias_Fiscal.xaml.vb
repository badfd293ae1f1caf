' Reuses the bank accounts screen as a subclass, adding no behaviour.
Imports S9_Classe_Dados
Imports S9_Classes
Public Class Tela_Contas_Bancarias_Fiscal
    Inherits Tela_Contas_Bancarias

End Class
