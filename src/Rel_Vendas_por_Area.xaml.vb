Partial Public Class Tela_Rel_Vendas_por_Area

End Class
