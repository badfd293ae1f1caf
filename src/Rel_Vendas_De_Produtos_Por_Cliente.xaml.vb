Partial Public Class Tela_Rel_Vendas_De_Produtos_Por_Cliente
    
End Class
