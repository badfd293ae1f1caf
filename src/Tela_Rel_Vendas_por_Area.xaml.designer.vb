<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Tela_Rel_Vendas_por_Area

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Busca_Filial As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Filial As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents DatePicker_Data_Inicial As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents DatePicker_Data_Final As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Capital_Nome As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Estado As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Check_Serv As Global.JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Check_Excluir As Global.JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents Busca_Cli_Classe As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Nome_Cli_Classe As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Combo_Area As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Combo_Ordem As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton

End Class
