Partial Public Class UC_Informacoes_Pagar
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Tela_Em_Si_Pagar Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Tela_Em_Si_Pagar As System.Windows.Controls.Grid
    
    '''<summary>
    '''Filial_Busca Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Filial_Busca As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Filial_Nome Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Filial_Nome As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Pagar_Sit_Contas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Contas As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Pagar_Sit_Todas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Todas As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Pagar_Sit_Pagas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Pagas As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Pagar_Sit_Pagar Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Pagar As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Pagar_Sit_Contas_Pagas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Contas_Pagas As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Pagar_Sit_Pagas_Todas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Pagas_Todas As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Pagar_Sit_Pagas_Liquidadas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Pagas_Liquidadas As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Pagar_Sit_Pagas_Nao_Liquidadas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Pagas_Nao_Liquidadas As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Pagar_Sit_Pagas_Somente_Renegociadas Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Pagar_Sit_Pagas_Somente_Renegociadas As System.Windows.Controls.ComboBoxItem
    
    '''<summary>
    '''Espaco Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Espaco As System.Windows.Controls.Grid
    
    '''<summary>
    '''Button_Remontar Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Button_Remontar As Global.JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''Espera_Total_Geral Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Espera_Total_Geral As S9_Funcoes.Espera_Circular_Pequena
    
    '''<summary>
    '''Espera_Totais_Pagas_Pagar Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Espera_Totais_Pagas_Pagar As S9_Funcoes.Espera_Circular_Pequena
    
    '''<summary>
    '''Espera_Totais_Situacoes Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Espera_Totais_Situacoes As S9_Funcoes.Espera_Circular_Pequena
    
    '''<summary>
    '''DataGrid_Pagar Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents DataGrid_Pagar As Global.JaltaRioControls.JaltaRioDataGrid
    
    '''<summary>
    '''Coluna_Situacao Name field
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Coluna_Situacao As Global.JaltaRioControls.JaltaRioDataGridColuna_Botao
End Class
