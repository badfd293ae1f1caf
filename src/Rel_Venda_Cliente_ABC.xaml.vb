Partial Public Class Tela_Rel_Venda_Cliente_ABC

End Class
