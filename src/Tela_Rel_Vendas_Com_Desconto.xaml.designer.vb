Partial Public Class Tela_Rel_Vendas_Com_Desconto

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Busca_Filial As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Filial As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Busca_Vendedor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Vendedor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Combo_Selecao_Vendedor As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents DatePicker_Data_Inicial As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents DatePicker_Data_Final As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents B_Imprimir As Global.JaltaRioControls.JaltaRioButton
End Class
