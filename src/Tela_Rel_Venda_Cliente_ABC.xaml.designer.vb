Partial Public Class Tela_Rel_Venda_Cliente_ABC
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    
    '''<summary>
    '''Tela_Raiz control.
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si control.
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Botoes_Controle_Tela control.
    '''</summary>
    Friend WithEvents Botoes_Controle_Tela As Global.JaltaRioControls.JaltaRioCabecalho
    
    '''<summary>
    '''Filial control.
    '''</summary>
    Friend WithEvents Filial As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Filiais control.
    '''</summary>
    Friend WithEvents Text_Filiais As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Fornecedor control.
    '''</summary>
    Friend WithEvents Fornecedor As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Fornecedor control.
    '''</summary>
    Friend WithEvents Text_Fornecedor As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Classe_Cliente control.
    '''</summary>
    Friend WithEvents Classe_Cliente As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Classe_Cliente control.
    '''</summary>
    Friend WithEvents Text_Classe_Cliente As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Vendedor1 control.
    '''</summary>
    Friend WithEvents Vendedor1 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Vendedor1 control.
    '''</summary>
    Friend WithEvents Text_Vendedor1 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Vendedor2 control.
    '''</summary>
    Friend WithEvents Vendedor2 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Vendedor2 control.
    '''</summary>
    Friend WithEvents Text_Vendedor2 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Comissionado control.
    '''</summary>
    Friend WithEvents Comissionado As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Comissionado control.
    '''</summary>
    Friend WithEvents Text_Comissionado As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Dt_De control.
    '''</summary>
    Friend WithEvents Dt_De As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Data_De control.
    '''</summary>
    Friend WithEvents Data_De As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Dt_Fim control.
    '''</summary>
    Friend WithEvents Dt_Fim As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Data_Fim control.
    '''</summary>
    Friend WithEvents Data_Fim As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Text_A control.
    '''</summary>
    Friend WithEvents Text_A As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Text_B control.
    '''</summary>
    Friend WithEvents Text_B As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Text_C control.
    '''</summary>
    Friend WithEvents Text_C As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''Combo_Sit_Cliente control.
    '''</summary>
    Friend WithEvents Combo_Sit_Cliente As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Combo_Produto_Servico control.
    '''</summary>
    Friend WithEvents Combo_Produto_Servico As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Combo_Valor control.
    '''</summary>
    Friend WithEvents Combo_Valor As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''btnImprimir control.
    '''</summary>
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
End Class
