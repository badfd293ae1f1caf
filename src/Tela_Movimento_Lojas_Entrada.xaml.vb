Imports S9_Classe_Dados
Imports S9_Classes.Classe_Movimento_Lojas_v2

Partial Public Class TelaAcoplavelAuxiliar

End Class
