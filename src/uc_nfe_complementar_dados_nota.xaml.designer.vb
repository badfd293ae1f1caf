Option Strict Off
Option Explicit On

Partial Public Class UC_NFe_Complementar_Dados_Nota
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Grid_Tela_Em_Si_Outros Name Field
    '''</summary>
    Friend WithEvents Grid_Tela_Em_Si_Outros As System.Windows.Controls.Grid
    
    '''<summary>
    '''Numero_Nota Name Field
    '''</summary>
    Friend WithEvents Numero_Nota As System.Windows.Controls.TextBox
    
    '''<summary>
    '''Observacoes Name Field
    '''</summary>
    Friend WithEvents Observacoes As JaltaRioControls.JaltaRioTextBox
    
End Class
