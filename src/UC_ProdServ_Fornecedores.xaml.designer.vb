Partial Class ProdServFornecedoresScreen
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents UC_ProdServ_Fornecedores As ProdServFornecedoresScreen
    Friend WithEvents MoveTransform As System.Windows.Media.TranslateTransform
    Friend WithEvents Tela_em_Si As System.Windows.Controls.Grid
    Friend WithEvents Borda_Titulo_Fornecedores As System.Windows.Controls.Border
    Friend WithEvents B_Ajuda_Fornecedores_ProdServ As System.Windows.Controls.ContentControl
    Friend WithEvents B_Fornecedor As JaltaRioControls.JaltaRioButton
    Friend WithEvents Grid_Conteudo As System.Windows.Controls.Grid
    Friend WithEvents Lista_Fornecedor As JaltaRioControls.JaltaRioListBox
    Friend WithEvents Button_Adiciona_Fornecedor As JaltaRioControls.JaltaRioButton
    Friend WithEvents Button_Remove_Fornecedor As JaltaRioControls.JaltaRioButton
End Class
