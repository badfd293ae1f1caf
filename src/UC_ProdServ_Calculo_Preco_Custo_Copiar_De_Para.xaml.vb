Partial Public Class UC_ProdServ_Calculo_Preco_Custo_Copiar_De_Para
    Inherits System.Windows.Controls.UserControl

End Class
