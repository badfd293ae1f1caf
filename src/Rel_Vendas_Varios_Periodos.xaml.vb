Imports S9_Classe_Dados.Util.Log
Partial Public Class Tela_Rel_Vendas_Varios_Periodos

End Class
