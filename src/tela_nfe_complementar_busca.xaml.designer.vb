Option Strict Off
Option Explicit On

Partial Public Class Tela_NFe_Complementar_Busca
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Tela_Raiz Name Field
    '''</summary>
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si Name Field
    '''</summary>
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''DataGrid_Busca Name Field
    '''</summary>
    Friend WithEvents DataGrid_Busca As JaltaRioControls.JaltaRioDataGrid
    
    '''<summary>
    '''B_Selecionar Name Field
    '''</summary>
    Friend WithEvents B_Selecionar As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Novo Name Field
    '''</summary>
    Friend WithEvents B_Novo As JaltaRioControls.JaltaRioButton
    
    '''<summary>
    '''B_Voltar Name Field
    '''</summary>
    Friend WithEvents B_Voltar As JaltaRioControls.JaltaRioButton
    
End Class
