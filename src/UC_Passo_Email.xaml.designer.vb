Partial Public Class UC_Passo_Email
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid

    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid

    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho

    Friend WithEvents Desenho As Global.System.Windows.Controls.Border

    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock

    Friend WithEvents Email As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents B_Selecionar_Emails As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Combo_Config_Layout As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents B_Adicionar_Layout_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Combo_Config_Email As Global.JaltaRioControls.JaltaRioComboBox

    Friend WithEvents B_Adicionar_Servidor As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents Descricao_Historico As Global.JaltaRioControls.JaltaRioTextBox

    Friend WithEvents Somente_Historico As Global.JaltaRioControls.JaltaRioCheckBox

    Friend WithEvents B_Prorrogar_Passo_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Pular_Passo_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Suspender_Cobranca_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Adicionar_Historico As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Adicionar_Historico_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Enviar_Email_Confirmar_Passo_Email As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Confirmar_Sem_Envio As Global.JaltaRioControls.JaltaRioButton

    Friend WithEvents B_Voltar_Passo_Email As Global.JaltaRioControls.JaltaRioButton
End Class
