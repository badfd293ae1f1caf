Option Strict On
Option Explicit On

Partial Public Class Tela_Emissao_Carne_Codigo_Barras
    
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
    '''Grid_Valor control.
    '''</summary>
    Friend WithEvents Grid_Valor As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Text_Filiais control.
    '''</summary>
    Friend WithEvents Text_Filiais As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Grid_Cliente control.
    '''</summary>
    Friend WithEvents Grid_Cliente As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Text_Clientes control.
    '''</summary>
    Friend WithEvents Text_Clientes As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Cbo_Utiliza_Data control.
    '''</summary>
    Friend WithEvents Cbo_Utiliza_Data As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''Nota control.
    '''</summary>
    Friend WithEvents Nota As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Nota control.
    '''</summary>
    Friend WithEvents Text_Nota As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Sequencia control.
    '''</summary>
    Friend WithEvents Sequencia As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Sequencia control.
    '''</summary>
    Friend WithEvents Text_Sequencia As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Data_De control.
    '''</summary>
    Friend WithEvents Data_De As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Data_Ate control.
    '''</summary>
    Friend WithEvents Data_Ate As Global.JaltaRioControls.JaltaRioDatePicker
    
    '''<summary>
    '''Obs1 control.
    '''</summary>
    Friend WithEvents Obs1 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Obs1 control.
    '''</summary>
    Friend WithEvents Text_Obs1 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Obs2 control.
    '''</summary>
    Friend WithEvents Obs2 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Obs2 control.
    '''</summary>
    Friend WithEvents Text_Obs2 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Obs3 control.
    '''</summary>
    Friend WithEvents Obs3 As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Text_Obs3 control.
    '''</summary>
    Friend WithEvents Text_Obs3 As Global.JaltaRioControls.JaltaRioTextBox
    
    '''<summary>
    '''Check_Imprimir control.
    '''</summary>
    Friend WithEvents Check_Imprimir As Global.JaltaRioControls.JaltaRioCheckBox
    
    '''<summary>
    '''cboModulo control.
    '''</summary>
    Friend WithEvents cboModulo As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''cbo_Layout control.
    '''</summary>
    Friend WithEvents cbo_Layout As Global.JaltaRioControls.JaltaRioComboBox
    
    '''<summary>
    '''btnImprimir control.
    '''</summary>
    Friend WithEvents btnImprimir As Global.JaltaRioControls.JaltaRioButton
End Class
