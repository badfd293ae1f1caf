Option Strict Off
Option Explicit On

Partial Public Class Tela_Confirguracoes_Importar_XML
    Inherits Global.System.Windows.Controls.UserControl
    
    '''<summary>
    '''Tela_Raiz name field.
    '''</summary>
    Friend WithEvents Tela_Raiz As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si name field.
    '''</summary>
    Friend WithEvents Tela_Em_Si As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Cab_Nome name field.
    '''</summary>
    Friend WithEvents Cab_Nome As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Borda_Externa_Configuracoes name field.
    '''</summary>
    Friend WithEvents Borda_Externa_Configuracoes As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''Grid_Host name field.
    '''</summary>
    Friend WithEvents Grid_Host As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Radio_CST49 name field.
    '''</summary>
    Friend WithEvents Radio_CST49 As Global.JaltaRioControls.JaltaRioRadioButton
    
    '''<summary>
    '''Radio_CST_Entrada_Saida name field.
    '''</summary>
    Friend WithEvents Radio_CST_Entrada_Saida As Global.JaltaRioControls.JaltaRioRadioButton
    
    '''<summary>
    '''Combo_Quantidade name field.
    '''</summary>
    Friend WithEvents Combo_Quantidade As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Combo_ICMS name field.
    '''</summary>
    Friend WithEvents Combo_ICMS As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''B_Gravar name field.
    '''</summary>
    Friend WithEvents B_Gravar As Global.JaltaRioControls.JaltaRioButton_Gravar
    
    '''<summary>
    '''B_Voltar name field.
    '''</summary>
    Friend WithEvents B_Voltar As Global.JaltaRioControls.JaltaRioButton
End Class
