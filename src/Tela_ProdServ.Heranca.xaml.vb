Partial Public Class Tela_ProdServ
    Inherits System.Windows.Controls.UserControl

#Region "Controles"

#End Region

End Class
