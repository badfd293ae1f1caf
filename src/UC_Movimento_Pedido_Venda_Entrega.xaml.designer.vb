Partial Public Class UC_Movimento_Pedido_Venda_Entrega
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents Tela_Raiz_Pedido_Venda_Entrega As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si_Pedido_Venda_Entrega As Global.System.Windows.Controls.Grid

    Friend WithEvents Grid_Conteudo As Global.System.Windows.Controls.Grid

    Friend WithEvents Busca_Operacao As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Operacao_Nome As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Lista_Prod_Serv As Global.JaltaRioControls.JaltaRioDataGrid

    Friend WithEvents B_Dividir_Linha As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Confirmar As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Cancelar As Global.JaltaRioControls.JaltaRioButton

End Class
