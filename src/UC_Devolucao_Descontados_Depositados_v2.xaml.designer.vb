Option Strict On
Option Explicit On


Partial Public Class DevolucaoDescontadosDepositadosControl
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''UC_Devolucao_Descontados_Depositados_v2 Name field
    '''</summary>
    Friend WithEvents UC_Devolucao_Descontados_Depositados_v2 As S9_Telas.DevolucaoDescontadosDepositadosControl
    
    '''<summary>
    '''Tela_Raiz Name field
    '''</summary>
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si Name field
    '''</summary>
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''Nome_Tela Name field
    '''</summary>
    Friend WithEvents Nome_Tela As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''B_Ajuda_Devolucao Name field
    '''</summary>
    Friend WithEvents B_Ajuda_Devolucao As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''Texto_Conta_Selecionada Name field
    '''</summary>
    Friend WithEvents Texto_Conta_Selecionada As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Grid_Cliente Name field
    '''</summary>
    Friend WithEvents Grid_Cliente As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Grid_Fornecedor Name field
    '''</summary>
    Friend WithEvents Grid_Fornecedor As System.Windows.Controls.Grid
    
    '''<summary>
    '''Cliente_Busca Name field
    '''</summary>
    Friend WithEvents Cliente_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Cliente_Nome Name field
    '''</summary>
    Friend WithEvents Cliente_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''TextBox_Historico Name field
    '''</summary>
    Friend WithEvents TextBox_Historico As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_Caixa Name field
    '''</summary>
    Friend WithEvents Grid_Caixa As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Caixa_Busca Name field
    '''</summary>
    Friend WithEvents Caixa_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Caixa_Nome Name field
    '''</summary>
    Friend WithEvents Caixa_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Data_Devolucao Name field
    '''</summary>
    Friend WithEvents Data_Devolucao As JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Grid_PlanoContas3 Name field
    '''</summary>
    Friend WithEvents Grid_PlanoContas3 As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''B_Ajuda_Plano_Contas_3 Name field
    '''</summary>
    Friend WithEvents B_Ajuda_Plano_Contas_3 As System.Windows.Controls.ContentControl
    
    '''<summary>
    '''Plano3_Busca Name field
    '''</summary>
    Friend WithEvents Plano3_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Plano3_Nome Name field
    '''</summary>
    Friend WithEvents Plano3_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_Conta_Bancaria Name field
    '''</summary>
    Friend WithEvents Grid_Conta_Bancaria As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Conta_Bancaria_Busca Name field
    '''</summary>
    Friend WithEvents Conta_Bancaria_Busca As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Conta_Bancaria_Nome Name field
    '''</summary>
    Friend WithEvents Conta_Bancaria_Nome As JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''B_Confirmar_Renegociacao Name field
    '''</summary>
    Friend WithEvents B_Confirmar_Renegociacao As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Volta_Busca Name field
    '''</summary>
    Friend WithEvents B_Volta_Busca As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Cancelar_Renegociacao Name field
    '''</summary>
    Friend WithEvents B_Cancelar_Renegociacao As JaltaRioControls.JaltaRioButton
    
End Class
