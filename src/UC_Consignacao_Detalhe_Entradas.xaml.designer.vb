Partial Public Class UC_Consignacao_Detalhe_Entradas
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''Tela_Raiz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Tela_Raiz As System.Windows.Controls.Grid
    
    '''<summary>
    '''Tela_Em_Si control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Tela_Em_Si As System.Windows.Controls.Grid
    
    '''<summary>
    '''B_Voltar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents B_Voltar As JaltaRioControls.JaltaRioButton
End Class
