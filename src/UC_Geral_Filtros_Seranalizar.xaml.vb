Imports S9_Classe_Dados
Imports S9_Telas.UC_Geral_Filtro

Partial Public Class ContasPagarReceberLancamentoGeral

End Class
