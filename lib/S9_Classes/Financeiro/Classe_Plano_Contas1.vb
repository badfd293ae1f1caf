Imports S9_Classe_Dados
''' <summary>
''' The accounts of level 1 of the plan of accounts (table Plano_Contas1): revenue or expense groups.
''' </summary>
Public Class Classe_Plano_Contas1
    Inherits Classe_Financeiro_Cadastro_Base(Of Plano_Contas1)

End Class
