Partial Class Tela_Rel_Contas_A_Pagar_Pagas

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Titulo_2 As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Cbo_Tipo_Relatorio As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Cbo_Opcao As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Filial As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Filial_Nome As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents B_Ajuda_Filial As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Plano2 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Plano3 As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Fornecedor As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Departamento As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Centro_Custo As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Cbo_Filtro_Data As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents B_Ajuda_Data_Rel_Contas_Pagas As Global.System.Windows.Controls.ContentControl

    Friend WithEvents Data_De As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Data_Ate As Global.JaltaRioControls.JaltaRioDatePicker

    Friend WithEvents Cbo_Tipo_Contas As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents Cbo_Ordenacao As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
End Class
