Partial Public Class UC_Rec_Dinheiro_v2
    
    '''<summary>
    '''Tela_Em_Si control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Dinheiro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents Dinheiro As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''B_Total_Dinheiro control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents B_Total_Dinheiro As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Forma_Vale control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Forma_Vale As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Valor_Vales control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Valor_Vales As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''B_Total_Vales control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents B_Total_Vales As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Valor_Conta_Bancaria control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Valor_Conta_Bancaria As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''B_Total_Conta_Bancaria control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents B_Total_Conta_Bancaria As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Conta_Banc_Busca control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Conta_Banc_Busca As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Conta_Banc_Nome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Conta_Banc_Nome As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Consolidado control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Consolidado As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''Data_Bom_Para control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Data_Bom_Para As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Text_Cheque control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Text_Cheque As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Forma_Conta_Caderno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Forma_Conta_Caderno As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''B_Ajuda_Conta_Caderno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents B_Ajuda_Conta_Caderno As Global.System.Windows.Controls.ContentControl
    
    '''<summary>
    '''TextBox_Conta_Caderno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TextBox_Conta_Caderno As Global.JaltaRioControls.JaltaRioTextBoxNumerico
    
    '''<summary>
    '''B_Total_Conta_Caderno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents B_Total_Conta_Caderno As Global.JaltaRioControls.JaltaRioButton
End Class
