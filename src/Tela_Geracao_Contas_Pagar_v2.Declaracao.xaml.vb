Imports S9_Classe_Dados

Partial Public Class Tela_Geracao_Contas_Pagar_v2


End Class
