Partial Public Class ChequePaymentControl
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents UC_Pag_Cheques_v2 As ChequePaymentControl
    Friend WithEvents Grid_Cabecalho As System.Windows.Controls.Grid
    Friend WithEvents Valor As JaltaRioControls.JaltaRioTextBoxNumerico
    Friend WithEvents B_Total_Parc As JaltaRioControls.JaltaRioButton
    Friend WithEvents Numero_Cheque As JaltaRioControls.JaltaRioTextBox
    Friend WithEvents Conta_Busca As JaltaRioControls.JaltaRioTextBox
    Friend WithEvents Conta_Nome As JaltaRioControls.JaltaRioTextBox
    Friend WithEvents Data_Inicial As JaltaRioControls.JaltaRioDatePicker
    Friend WithEvents Quantidade_Parcelas As JaltaRioControls.JaltaRioTextBoxNumerico
    Friend WithEvents Intervalo As JaltaRioControls.JaltaRioTextBoxNumerico
    Friend WithEvents Tipo_Intervalo As JaltaRioControls.JaltaRioComboBox
    Friend WithEvents Espaco2 As System.Windows.Controls.Grid
    Friend WithEvents Button_Lancar_Parcelas As JaltaRioControls.JaltaRioButton
    Friend WithEvents Grid_Parcelas As System.Windows.Controls.Grid
    Friend WithEvents DataGrid_Parcelas As JaltaRioControls.JaltaRioDataGrid
    Friend WithEvents PART_Remover As JaltaRioControls.JaltaRioButton
End Class
