Partial Public MustInherit Class MovimentoBuscaFiltroBasico
    Inherits System.Windows.Controls.UserControl

End Class
